/*
 * Builds a tree of value descriptions from a uniqueProp XML node. The constructor reads the node's
 * first child element and, by its local name, stores an enum or bits set id, or a size, in Data.
 * For arrays, lists and structs it recurses into nested uniqueProp nodes to fill Properties: an
 * array or list gets one child typed by its inner type, and a struct gets one child per
 * structElementProp. FirstElement and Child skip non-element nodes, such as whitespace and
 * comments.
 */
using System.Collections.Generic;
using System.Xml;

namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>
    /// The description of a property's value from the class file's uniqueProp element: its type,
    /// the element type of an array or list, the descriptions of its members (the element of an
    /// array or list, the elements of a struct) and its data (the enum/bits set, or the size).
    /// </summary>
    internal class UniqueProperty
    {
        public UniqueProperty(XmlNode uniquePropNode, BACNetType type)
        {
            this.Type = type;
            this.InnerType = BACNetType.None;
            this.Properties = new List<UniqueProperty>();
            // A null node or a node without a child element yields a leaf with only its type: Data
            // null and Properties empty.
            XmlElement prop = FirstElement(uniquePropNode);
            if (prop == null)
            {
                return;
            }

            switch (prop.LocalName)
            {
                case "enumProp":
                case "bitsProp":
                    this.Data = prop.GetAttribute("set");
                    break;

                case "arrayProp":
                case "listofProp":
                    if (prop.HasAttribute("type"))
                    {
                        // Without a type attribute InnerType stays None.
                        this.InnerType = XmltoClass.GetTypeFromString(prop.GetAttribute("type"));
                    }
                    // GetAttribute returns an empty string when the attribute is absent, so Data
                    // is never null for these kinds.
                    this.Data = prop.GetAttribute("size");
                    // If there is no nested uniqueProp, Child returns null and the recursion
                    // produces a bare leaf.
                    this.Properties.Add(new UniqueProperty(Child(prop, "uniqueProp"), this.InnerType));
                    break;

                case "structProp":
                    foreach (XmlNode element in prop.ChildNodes)
                    {
                        // Only structElementProp children count, so each struct member becomes one
                        // entry of Properties, in document order.
                        if (element is XmlElement && element.LocalName == "structElementProp")
                        {
                            BACNetType elementType = ((XmlElement)element).HasAttribute("type")
                                ? XmltoClass.GetTypeFromString(((XmlElement)element).GetAttribute("type"))
                                : BACNetType.None;
                            this.Properties.Add(new UniqueProperty(Child(element, "uniqueProp"), elementType));
                        }
                    }
                    break;

                default:
                    // Every other property kind keeps only its size.
                    this.Data = prop.GetAttribute("size");
                    break;
            }
        }

        public BACNetType Type { get; private set; }

        public BACNetType InnerType { get; private set; }

        public List<UniqueProperty> Properties { get; private set; }

        public string Data { get; private set; }

        private static XmlElement FirstElement(XmlNode node)
        {
            if (node != null)
            {
                foreach (XmlNode child in node.ChildNodes)
                {
                    if (child is XmlElement)
                    {
                        return (XmlElement)child;
                    }
                }
            }
            return null;
        }

        private static XmlNode Child(XmlNode node, string localName)
        {
            foreach (XmlNode child in node.ChildNodes)
            {
                if (child is XmlElement && child.LocalName == localName)
                {
                    return child;
                }
            }
            return null;
        }
    }
}
