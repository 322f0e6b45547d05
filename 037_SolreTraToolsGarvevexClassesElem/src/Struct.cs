using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a structure of data.
    /// </summary>
    [ElementName("struct", false)]
    public class Struct : ClassDataElement, IValue
    {
        /// <summary>
        ///     The elements of this structure.
        /// </summary>
        public List<StructElement> Elements { get; private set; }
        
        /// <summary>
        ///     Constructs a new Struct for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="elements">
        ///     Is the elements of this structure.
        /// </param>
        public Struct(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<StructElement> elements) : base(out parentFuture)
        {
            // The elements are copied once into a list the struct owns.
            Elements = new List<StructElement>(elements);
        }

        /// <summary>
        ///     Constructs a new Struct from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this Struct.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct a Struct.
        /// </param>
        public Struct(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // Every child node is read as a StructElement with this struct as its parent, in
            // document order.
            Elements = new List<StructElement>(ClassDataElementFactory.Create<StructElement>(this, node.Content));
        }

        /// <summary>
        ///     Converts this Struct back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this Struct.
        /// </returns>
        public override DomNode ToNode()
        {
            // Elements are written in list order, from the list as it stands when this is called.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Elements.Select(e => e.ToNode()));
        }
    }
}
