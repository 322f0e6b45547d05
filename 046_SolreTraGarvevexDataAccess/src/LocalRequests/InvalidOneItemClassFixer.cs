using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Checks for data elements with a single child of the types in the simpleDataTypes list.  
    /// Wraps these simple data types in an element corresponding to the wantedDataType.  
    /// Fixes any that are found.
    /// </summary>
    public class InvalidOneItemClassFixer : InvalidClassFixer
    {
        private readonly string collectionDataType;

        /// <summary>
        /// To look for data nodes with a single child of the types in the simpleDataTypes list
        /// </summary>
        /// <param name="types">The list of optional types</param>
        /// <param name="collectionDataType">The type to wrap the optional values in</param>
        internal InvalidOneItemClassFixer(IEnumerable<string> types, string collectionDataType)
            : this(types, collectionDataType, string.Empty)
        {
        }

        /// <summary>
        /// To look for data nodes with a single child of the types in the simpleDataTypes list
        /// </summary>
        /// <param name="types">The list of optional types</param>
        /// <param name="collectionDataType">The type to wrap the optional values in</param>
        /// <param name="namespacePrefix">Namespace prefix</param>
        public InvalidOneItemClassFixer(IEnumerable<string> types, string collectionDataType, string namespacePrefix)
            : base(string.Format("//{0}data[{1}]", namespacePrefix, ConcatenateTypes(PrefixNamespace(types, namespacePrefix))))
        {
            this.collectionDataType = collectionDataType;
        }

        /// <summary>
        /// Adds the namespace prefix in front of all the strings.
        /// </summary>
        /// <param name="types">The type list to prefix.</param>
        /// <param name="namespacePrefix">The namespace to prefix.</param>
        /// <returns>The prefixed type.</returns>
        private static IEnumerable<string> PrefixNamespace(IEnumerable<string> types, string namespacePrefix)
        {
            return types.Select(type => string.Format("{0}{1}", namespacePrefix, type));
        }

        /// <summary>
        /// Makes a type pattern 'type1 or type2 or type3 or ...' from the list of types
        /// </summary>
        /// <param name="types">The list of types</param>
        /// <returns>The type pattern.</returns>
        private static string ConcatenateTypes(IEnumerable<string> types)
        {
            return types.Aggregate((aggregate, type) => aggregate + " or " + type);
        }

        /// <summary>
        /// Create a correct list of child nodes corresponding to the invalid node
        /// </summary>
        protected override IEnumerable<XmlNode> CreateCorrectChildren(XmlNode invalidNode, XmlNode propertyNode)
        {
            var doc = invalidNode.OwnerDocument;
            if (doc == null)
            {
                throw new ApplicationException("Owner xml document is null in CreateCorrectChildren");
            }

            var element = doc.CreateNode(XmlNodeType.Element, this.collectionDataType, doc.FirstChild.NamespaceURI);
            // The single child is moved into the wrapper, so the base class's removal loop finds
            // no children left.
            element.AppendChild(invalidNode.FirstChild);
            
            return new[] { element };
        }

        /// <summary>
        /// Extract the node that corresponds to the invalid data node and the ref attribute that is used to find the remote object.
        /// </summary>
        /// <param name="node">The invalid data node</param>
        /// <param name="objectNode">The extracted object node</param>
        /// <param name="refAttribute">The extracted ref attribute</param>
        /// <returns>Whether the extraction worked</returns>
        protected override bool CheckDataPropertyNode(XmlNode node, out XmlNode objectNode, out XmlNode refAttribute)
        {
            // Only data nodes with exactly one child are wrapped.
            return base.CheckDataPropertyNode(node, out objectNode, out refAttribute) && node.ChildNodes.Count == 1;
        }

        /// <summary>
        /// Check the extraction of the property node from the class cache.
        /// </summary>
        /// <param name="node"></param>
        /// <returns>Whether to continue.</returns>
        protected override bool CheckClassPropertyNode(XmlNode node)
        {
            // Only properties whose class definition has this collection type are wrapped; a
            // missing type attribute throws.
            return base.CheckClassPropertyNode(node) && GetXmlAttributeValue(node, "type") == this.collectionDataType;
        }
    }
}
