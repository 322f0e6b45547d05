using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    ///     Defines a collection of property definitions.
    /// </summary>
    [ElementName("propertyDefns", false)]
    public class PropertyDefinitions : ClassDataElement
    {
        /// <summary>
        ///     The list of property definitions.
        /// </summary>
        public List<Property> Properties { get; private set; }

        /// <summary>
        ///     Constructs a new PropertyDefinitions for the sake of forward referencing a parent class.
        /// </summary>
        /// <param name="parentFuture">
        ///     Is an Future&lt;ClassDataElement> that will return this object when it is passed.
        /// </param>
        /// <param name="properties">
        ///     Is the list of properties definitions.
        /// </param>
        public PropertyDefinitions(out Helpers.Future<ClassDataElement> parentFuture, IEnumerable<Property> properties) : base(out parentFuture)
        {
            // The properties are copied into a new list, so the caller's sequence is enumerated
            // once and later changes to it are not seen.
            Properties = new List<Property>(properties);
        }

        /// <summary>
        ///     Constructs a new PropertyDefinitions from a DomNode.
        /// </summary>
        /// <param name="parent">
        ///     Is the ClassDataElement that will be the parent of this PropertyDefinitions.
        /// </param>
        /// <param name="node">
        ///     Is the DomNode that holds the information to construct a PropertyDefinitions.
        /// </param>
        public PropertyDefinitions(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            // The list is built up fully before it is assigned, so Properties is never left partly
            // filled by this constructor.
            List<Property> properties = new List<Property>();
            foreach (DomNode childNode in node.Content)
            {
                ClassDataElement classDataElement = ClassDataElementFactory.Create(this, childNode);
                
                // Both "propertyDefn" and "property" elements map to Property, so either tag is
                // accepted here.
                if (classDataElement is Property)
                {
                    properties.Add((Property) classDataElement);
                    continue;
                }
                
                // Any non-Property child aborts construction, and the properties read before it
                // are discarded along with the object.
                throw new System.Exception("Only property tags can be children of the propertyDefns tag.");
            }

            Properties = properties;
        }

        /// <summary>
        ///     Converts this PropertyDefinitions back into a DomNode.
        /// </summary>
        /// <returns>
        ///     Returns the DomNode of this PropertyDefinitions.
        /// </returns>
        public override DomNode ToNode()
        {
            // Written in list order, from Properties as it stands when this is called.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, Properties.Select(p => p.ToNode()));
        }
    }
}
