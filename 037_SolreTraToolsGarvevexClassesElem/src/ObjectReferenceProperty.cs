using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a reference to an object.
    /// </summary>
    [ElementName("objrefProp", false)]
    public class ObjectReferenceProperty : ClassDataElement, IProperty
    {
        /// <summary>
        ///     A list of the possible classes that this object may reference.
        /// </summary>
        public List<Class> Classes { get; private set; }

        /// <summary>
        ///     Constructs a new ObjectReferenceProperty for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="classes">
        ///     Is the classes that this object reference could reference.
        /// </param>
        public ObjectReferenceProperty(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<Class> classes) : base(out parentFuture)
        {
            // The list is copied, so later changes to the caller's sequence do not reach Classes.
            // The sequence is enumerated once here.
            Classes = new List<Class>(classes);
        }

        /// <summary>
        ///     Constructs a new ObjectReferenceProperty from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this ObjectReferenceProperty.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct an ObjectReferenceProperty.
        /// </param>
        public ObjectReferenceProperty(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Each child node of the element is read as a Class with this reference as its parent.
            // Child order is kept, so ToNode writes the classes back in the order they were read.
            Classes = new List<Class>(ClassDataElementFactory.Create<Class>(this, node.Content));
        }

        /// <summary>
        ///     Converts this ObjectReferenceProperty back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this ObjectReferenceProperty.
        /// </returns>
        public override DomNode ToNode()
        {
            // The children come from Classes, not from the original node, so changes made to
            // Classes after construction are what gets written out.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Classes.Select(c => c.ToNode()));
        }
    }
}
