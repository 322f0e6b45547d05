/*
 * Describes a data element: a property id stored as an integer attribute and exposed as an
 * AttributeSet value, plus at most one UniqueProperty and one default value as children. Parsing
 * sorts each child by its type, and ToNode writes them back in a fixed order.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName("data", false)]
    public class Data : ClassDataElement
    {
        public AttributeSet? PropertyId
        {
            get
            {
                var attId = AttributePropertyHandler<int>.Get("propId", this);
                if (!attId.HasValue)
                {
                    return null;
                }
                else
                {
                    // The stored int is narrowed to ushort before the enum cast; in an unchecked
                    // context 70000 becomes 4464.
                    return (AttributeSet)(ushort)attId;
                }
            }
            set
            {
                // The enum is widened to int for storage, the reverse of the getter's conversion.
                AttributePropertyHandler<int>.Set("propId", this, (int?)value);
            }
        }

        public IValue DefaultValue { get; set; }
        public UniqueProperty UniqueProperty { get; set; }

        public Data(out Future<ClassDataElement> parentFuture, AttributeSet? propertyId, UniqueProperty uniqueProperty, IValue defaultValue) : base(out parentFuture)
        {
            this.PropertyId = propertyId;
            this.UniqueProperty = uniqueProperty;
            this.DefaultValue = defaultValue;
        }

        public Data(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            foreach (var dataChild in node.Content)
            {
                var instance = ClassDataElementFactory.Create(this, dataChild);
                // A repeated child of the same kind overwrites the earlier one, so only the last
                // is kept.
                if (instance is UniqueProperty)
                {
                    this.UniqueProperty = (UniqueProperty)instance;
                }
                else if (instance is IValue)
                {
                    this.DefaultValue = (IValue)instance;
                }
                else
                {
                    // Any other child aborts parsing of the whole element.
                    throw new Exception("Only UniqueProperty or a default value tag can be a child of the data tag.");
                }
            }
        }

        public override DomNode ToNode()
        {
            var children = new List<DomNode>(2);
            // UniqueProperty is always written before the default value, whatever order the parsed
            // node had.
            if (this.UniqueProperty != null)
            {
                children.Add(this.UniqueProperty.ToNode());
            }

            if (this.DefaultValue != null)
            {
                children.Add(((ClassDataElement)this.DefaultValue).ToNode());
            }

            return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes, children);
        }
    }
}
