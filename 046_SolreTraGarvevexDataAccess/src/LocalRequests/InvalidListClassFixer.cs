/*
 * Rebuilds data nodes that hold list or listElement content so that each child matches the element
 * type in the class cache property definition. The base class selects those data nodes and hands
 * each one here with its property node; the returned children replace the node's old children.
 * Nested values are rebuilt recursively against the nested definitions in the class cache.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Checks for invalid list elements in property values.  Fixes any that are found.
    /// </summary>
    class InvalidListClassFixer : InvalidClassFixer
    {
        private const string StructElement = "structElement";
        private const string ListElement = "listElement";
        private const string List = "list";
        private const string Struct = "struct";

        /// <summary>
        /// Constructor
        /// </summary>
        internal InvalidListClassFixer()
            : base("//data[descendant::list] | //data[descendant::listElement]")
        {
        }

        /// <summary>
        /// Create a correct list of child nodes corresponding to the invalid node
        /// </summary>
        protected override IEnumerable<XmlNode> CreateCorrectChildren(XmlNode invalidNode, XmlNode propertyNode)
        {
            var result = new List<XmlNode>();

            var doc = invalidNode.OwnerDocument;
            if (doc == null)
            {
                throw new ApplicationException("Owner xml document is null in CreateCorrectChildren");
            }

            // A structProp definition means each child becomes a structElement; otherwise the
            // property's type attribute names the child element, and a missing attribute throws.
            var elementType = propertyNode.Name == "structProp" ? StructElement : GetXmlAttributeValue(propertyNode, "type");

            for (var j = 0; j < invalidNode.ChildNodes.Count; j++)
            {
                var child = invalidNode.ChildNodes[j];

                // A listElement wrapping a list is unwrapped to the inner list unless struct
                // elements are wanted.
                if (child.Name == ListElement && child.FirstChild != null && child.FirstChild.Name == List && elementType != StructElement)
                    child = child.FirstChild;

                var node = child;

                // Children already named as the wanted type are kept unchanged.
                if (child.Name != elementType)
                {
                    node = doc.CreateNode(XmlNodeType.Element, elementType, doc.FirstChild.NamespaceURI);

                    XmlAttributeCollection att = null;
                    if (child.Name == ListElement && child.FirstChild != null && child.FirstChild.Attributes != null && child.FirstChild.Attributes.Count > 0)
                    {
                        att = child.FirstChild.Attributes;
                    }
                    else if (child.Attributes != null && child.Attributes.Count > 0)
                    {
                        att = child.Attributes;
                    }

                    if (elementType != StructElement)
                    {
                        // Each Append moves the attribute off its old element, so att shrinks
                        // until the loop ends.
                        while (att != null && att.Count > 0)
                        {
                            node.Attributes.Append(att[0]);
                        }
                    }

                    // Struct elements are matched by position: the third child (j = 2) selects
                    // structElementProp[position()=3 and @type], since XPath counts from 1.
                    var cacheNode = elementType == StructElement ? GetCacheTypeNode(propertyNode, elementType, j + 1) : GetCacheTypeNode(propertyNode, elementType);

                    if (cacheNode == null)
                    {
                        // Without a nested definition, only a leaf can be copied: no children, or
                        // a single element or text child whose text is taken.
                        if (child.ChildNodes.Count == 0 || (child.ChildNodes.Count == 1 && (child.FirstChild.NodeType == XmlNodeType.Element || child.FirstChild.NodeType == XmlNodeType.Text)))
                        {
                            node.InnerText = child.InnerText;
                        }
                        else
                        {
                            throw new ApplicationException("Unexpected xml in CreateCorrectChildren");
                        }
                    }
                    else
                    {
                        // A nested definition means the child is rebuilt recursively against that
                        // definition.
                        foreach (var grandChild in this.CreateCorrectChildren(child, cacheNode))
                        {
                            node.AppendChild(grandChild);
                        }
                    }
                }

                result.Add(node);
            }

            return result;
        }

        private static XmlNode GetCacheTypeNode(XmlNode currentNode, string dataType)
        {
            // With the data type "struct", the "[@type]" filter is dropped.
            return GetCacheTypeNodeHelper(currentNode, dataType + "Prop" + (dataType == Struct ? string.Empty : "[@type]"));
        }

        private static XmlNode GetCacheTypeNode(XmlNode currentNode, string dataType, int index)
        {
            return GetCacheTypeNodeHelper(currentNode, dataType + "Prop[position()=" + index + (dataType == Struct ? string.Empty : " and @type") + "]");
        }

        private static XmlNode GetCacheTypeNodeHelper(XmlNode currentNode, string elementPart)
        {
            // Looks directly under the node first, then under its uniqueProp child.
            return currentNode.SelectSingleNode("./" + elementPart) ?? currentNode.SelectSingleNode("./uniqueProp/" + elementPart);
        }
    }
}
