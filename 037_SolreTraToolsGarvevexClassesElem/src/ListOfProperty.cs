/*
 * Describes a list-typed property. Its element type and an optional size limit live in attributes,
 * while an optional UniqueProperty is its only child element.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName(name: "listofProp")]
    public class ListOfProperty: ClassDataElement, IProperty, IListProperty
    {
        public string Type { get { return StringAttributeHandler.Get("type", this); } set { StringAttributeHandler.Set("type", this, value); } }
        public uint? Limit { get { return AttributePropertyHandler<uint>.Get("limit", this); } set { AttributePropertyHandler<uint>.Set("limit", this, value); } }
        public UniqueProperty UniqueProperty { get; private set; }

        public ListOfProperty(ClassDataElement parent, DomNode node): base(parent, node)
        {
            // Only the first child node is considered; any further children are dropped.
            UniqueProperty = ClassDataElementFactory.Create<UniqueProperty>(this, node.Content.FirstOrDefault());
        }

        /// <summary>
        /// Limit is left unset by this constructor; assign it afterwards if it is needed.
        /// </summary>
        public ListOfProperty(out Helpers.Future<ClassDataElement> parentFuture, string type, UniqueProperty uniqueProperty): base(out parentFuture)
        {
            Type = type;
            UniqueProperty = uniqueProperty;
        }

        public override DomNode ToNode()
        {
            var nodes = new List<DomNode>();
            // A null UniqueProperty produces an element with no children.
            if (UniqueProperty != null) nodes.Add(UniqueProperty.ToNode());
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes, nodes.ToArray());
        }
    }
}
