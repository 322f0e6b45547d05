using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Checks for invalid elements in property values of the type identified by the xpath passed to the constructor.  Fixes any that are found.
    /// </summary>
    public abstract class InvalidClassFixer
    {
        private readonly string xPath; 

        /// <summary>
        /// Create a correct list of child nodes corresponding to the invalid node
        /// </summary>
        protected abstract IEnumerable<XmlNode> CreateCorrectChildren(XmlNode invalidNode, XmlNode propertyNode);

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="xPath">The xPath that identifies the data nodes that might be invalid.</param>
        protected InvalidClassFixer(string xPath)
        {
            this.xPath = xPath;
        }

        /// <summary>
        /// Action delegate used to trace the fixes that are made
        /// </summary>
        public Action<string> TraceDelegate { protected get; set; }

        /// <summary>
        /// Extract the node that corresponds to the invalid data node and the ref attribute that is used to find the remote object.
        /// </summary>
        /// <param name="node">The invalid data node</param>
        /// <param name="objectNode">The extracted object node</param>
        /// <param name="refAttribute">The extracted ref attribute</param>
        /// <returns>Whether the extraction worked</returns>
        protected virtual bool CheckDataPropertyNode(XmlNode node, out XmlNode objectNode, out XmlNode refAttribute)
        {
            objectNode = node != null ? node.ParentNode : null;
            return this.CheckDataObjectNode(objectNode, out refAttribute);
        }

        /// <summary>
        /// Extract the ref attribute that is used to find the remote object.
        /// </summary>
        /// <param name="node">The invalid data node</param>
        /// <param name="refAttribute">The extracted ref attribute</param>
        /// <returns>Whether the extraction worked.</returns>
        protected virtual bool CheckDataObjectNode(XmlNode node, out XmlNode refAttribute)
        {
            refAttribute = node != null && node.Attributes != null ? node.Attributes["ref"] : null;
            return this.CheckReferenceAttribute(refAttribute);
        }

        /// <summary>
        /// Check the extracted ref attribute.
        /// </summary>
        /// <param name="attribute">The extracted ref attribute.</param>
        /// <returns>Whether to continue.</returns>
        protected virtual bool CheckReferenceAttribute(XmlNode attribute)
        {
            return attribute != null;
        }

        /// <summary>
        /// Check the extraction of the property node from the class cache.
        /// </summary>
        /// <param name="node"></param>
        /// <returns>Whether to continue.</returns>
        protected virtual bool CheckClassPropertyNode(XmlNode node)
        {
            return node != null;
        }

        /// <summary>
        /// Make an invalid node valid using the list of correct child nodes.
        /// </summary>
        /// <param name="invalidNode">Invalid node.</param>
        /// <param name="propertyNode">Property node from the current class cache corresponding to invalid node.</param>
        /// <returns>Whether a fix was made.</returns>
        private bool FixInvalidNode(XmlNode invalidNode, XmlNode propertyNode)
        {
            // Get the list of correct child nodes
            var correctChildren = this.CreateCorrectChildren(invalidNode, propertyNode);

            // Lose the current child nodes
            while (invalidNode.FirstChild != null)
            {
                invalidNode.RemoveChild(invalidNode.FirstChild);
            }

            // Add in the correct child nodes
            foreach (var correctChild in correctChildren)
            {
                invalidNode.AppendChild(correctChild);
            }

            // Return the result
            return correctChildren.Any();
        }

        /// <summary>
        /// Create a dictionary of functions that return the same data type and call CheckForInvalidElements with that dictionary. 
        /// This is used when the remote object for each invalid data node are all of the same data type.
        /// </summary>
        /// <param name="doc">The source xml document.</param>
        /// <param name="classMap">A dictionary of invalid data node to the data type of the remote object.</param>
        internal void CheckForInvalidElements(XmlDocument doc, Dictionary<string, int?> classMap)
        {
            // Create a dictionary of functions that return the same data type
            var dict = new Dictionary<string, Func<XmlNode, int?>>();
            foreach (var kvp in classMap)
            {
                var value = kvp.Value;
                // The value is copied into a local so each delegate captures its own map entry.
                dict[kvp.Key] = n => value;
            }

            // Call the method using the dictionary of objects
            this.CheckForInvalidElements(doc, dict, null);
        }

        /// <summary>
        /// Check the source xml document for data nodes that are not valid and try to fix any that are found.
        /// </summary>
        /// <param name="doc">The source xml document.</param>
        /// <param name="classMap">A dictionary of invalid data node to the data type of the remote object.</param>
        /// <param name="nsmgr">Optional namespace manager for the xpath query</param>
        /// <returns>Whether a fix has been made.</returns>
        public bool CheckForInvalidElements(XmlDocument doc, Dictionary<string, Func<XmlNode, int?>> classMap, XmlNamespaceManager nsmgr)
        {
            var result = false;

            // Select the list of invalid data nodes
            var list = (nsmgr == null) ? doc.SelectNodes(this.xPath) : doc.SelectNodes(this.xPath, nsmgr);

            // Exit if there are no invalid data nodes
            if (list == null || list.Count <= 0)
            {
                return result;
            }

            // Iterate through the list of invalid data nodes
            foreach (XmlNode dataNode in list)
            {
                string propId;

                // Get the target class property id from the parent property node, otherwise from the data node
                if (dataNode.ParentNode == null ||
                    (!dataNode.ParentNode.Name.Equals("property", StringComparison.InvariantCultureIgnoreCase) && !dataNode.ParentNode.Name.Equals("simulationProperty", StringComparison.InvariantCultureIgnoreCase)) ||
                    !TryGetXmlAttributeValue(dataNode.ParentNode, "id", out propId))
                {
                    // Throws ArgumentException when neither the parent nor the data node supplies
                    // an id.
                    propId = GetXmlAttributeValue(dataNode, "propId");
                }

                // Skip names and network ids
                if (propId.Equals("663") || propId.Equals("103") || propId.Equals("3113") || propId.Equals("85"))
                {
                    continue;
                }

                // Check the data property node
                XmlNode objectNode;
                XmlNode refAttribute;
                // The parent (property) node is passed, so the object node is the grandparent of
                // the data node, and its ref attribute keys classMap.
                if (!CheckDataPropertyNode(dataNode.ParentNode, out objectNode, out refAttribute))
                {
                    continue;
                }

                //  try and get the target class id
                int? targetClassId = null;
                // An entry in classMap takes priority; when the entry is missing or yields null,
                // the class id is read from the reference.
                if (classMap.ContainsKey(refAttribute.Value))
                {
                    targetClassId = classMap[refAttribute.Value](dataNode);
                }

                int? targetClassIdTmp = targetClassId ?? GetGarvevexClassId(refAttribute.Value);
                // Class 612 is skipped, and so is a reference where no class id could be found.
                if (targetClassIdTmp == null || targetClassIdTmp == 612) // skip Site
                    continue;

                // This uses the global cache and may load it on first use.
                var classPropertyNode = ClassCacheManager.LoadedCache.GetClassPropertyNode(targetClassIdTmp.ToString(), propId);

                // Check the extracted class property node
                if (!this.CheckClassPropertyNode(classPropertyNode))
                {
                    continue;
                }

                // If there is a trace, tell them  what we have done.
                if (this.TraceDelegate != null)
                {
                    this.TraceDelegate(string.Format("Fixing invalid data in object '{0}', property '{1}'", refAttribute.Value, propId));
                }

                // Fix the invalid node
                result = this.FixInvalidNode(dataNode, classPropertyNode) || result;
            }

            return result;
        }


        /// <summary>
        /// Check an xml document for invalid list data elements, fix any that are found, and return the fixed xml.
        /// </summary>
        /// <param name="xml">Xml document.</param>
        /// <param name="classMap">A dictionary list of invalid data node to the data type of the remote object.</param>
        /// <returns>Fixed xml document.</returns>
        public static string CheckForInvalidElements(string xml, Dictionary<string, int?> classMap)
        {
            // Remove default namespace xmlns="..." or prefixed namespace xmlns:x="..."
            var rgx = new System.Text.RegularExpressions.Regex(@"xmlns(:.+?)?\s*=\s*[""'].*?[""']");
            // Namespace declarations are removed so that the unprefixed XPath queries of the
            // fixers can match.
            xml = rgx.Replace(xml, "");

            var doc = new XmlDocument();
            doc.LoadXml(xml);

            try
            {
                InvalidClassFixer listFixer = new InvalidListClassFixer();
                InvalidClassFixer listofFixer = new InvalidOneItemClassFixer(Configuration.SimpleDataTypes, "listof");
                InvalidClassFixer arrayFixer = new InvalidOneItemClassFixer(Configuration.SimpleDataTypes, "array");

                // The list fix runs before the listof and array wrappers, and each one sees the
                // document as the previous fixer left it.
                listFixer.CheckForInvalidElements(doc, classMap);
                listofFixer.CheckForInvalidElements(doc, classMap);
                arrayFixer.CheckForInvalidElements(doc, classMap);
            }
            catch (Exception ex)
            {
                // The exception message contains the whole XML document.
                throw new ApplicationException("Exception during CheckForInvalidElements (xml = '" + xml + "')", ex);
            }

            return doc.InnerXml;
        }

        /// <summary>
        /// Extract the garvevex class id from an object reference that contains it.
        /// </summary>
        /// <param name="itemReference">The garvevex object reference.</param>
        /// <returns>Extracted class id or null.</returns>
        private int? GetGarvevexClassId(string itemReference)
        {
            if (DataAccess.BehaviorProvider != null)
            {
                return DataAccess.BehaviorProvider.GetGarvevexClassId(itemReference);
            }

            // there are two forms for the object reference:
            // 1. "<path>/<class id>_<...>" for base objects
            // 2. "<topo path>:<device id>:<network type>:<network id>:<class id>:<obj> for extended objects - <topo path> could contain multiple ':'

            int classId;

            // Take the text after the last '.' or '/' up to the first '_'
            var lastSegment = itemReference.Substring(itemReference.LastIndexOfAny(new[] { '.', '/' }) + 1);
            string idString = lastSegment.Split('_')[0];
            
            // Check good class id.
            if (int.TryParse(idString, out classId) && classId >= 128)
            {
                return classId;
            }

            // The value MTD, class id is 255, but actual reference in names is 'Device Diagnostic'.
            if (idString == "Device Diagnostic")
            {
                return 255;
            }

            // Like <path>:0:NI:0:1315:0
            var parts = itemReference.Split(':');
            // A colon reference with five or six parts gives its second-to-last part, for example
            // "a:0:NI:0:1315:0" gives 1315.
            if (parts.Length == 5 || parts.Length == 6)
            {
                idString = parts[parts.Length - 2];
                int.TryParse(idString, out classId);
            }

            // When nothing parses, this returns 0 rather than null, and lookup continues with
            // class id "0".
            return classId;
        }

        /// <summary>
        /// Get an xml attribute value from a node
        /// </summary>
        /// <param name="node">xml node</param>
        /// <param name="attributeName">xml attribute</param>
        /// <returns>attribute value</returns>
        protected static string GetXmlAttributeValue(XmlNode node, string attributeName)
        {
            string value;

            if (TryGetXmlAttributeValue(node, attributeName, out value))
            {
                return value;
            }

            throw new ArgumentException("Node does not contain the attribute '" + attributeName + "'");
        }

        /// <summary>
        /// Try and get an xml attribute value from a node
        /// </summary>
        /// <param name="node">xml node</param>
        /// <param name="attributeName">xml attribute</param>
        /// <param name="result">attribute value</param>
        /// <returns>true if can be retrieved</returns>
        protected static bool TryGetXmlAttributeValue(XmlNode node, string attributeName, out string result)
        {
            if (node != null && node.Attributes != null && node.Attributes[attributeName] != null)
            {
                result = node.Attributes[attributeName].Value;
                return true;
            }

            result = null;
            return false;
        }
    }
}
