using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;

using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.GarvevexIII.Constants;


namespace SolreTra.Garvevex.DataAccess.Util
{
    /// <summary>
    /// This class provides a set of utility functions for CAF document manipulation
    /// </summary>
    internal static class CafDocumentUtil
    {
        /// <summary>
        /// This function patches the data of the main CAF document (doc) with that in the parameter file
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="nsmgr"></param>
        /// <param name="parameterFile"></param>
        internal static void ReplaceWithParameters(XmlDocument doc, XmlNamespaceManager nsmgr, string parameterFile)
        {
            // A null or empty parameter file means there is nothing to patch, but a non-empty path
            // that does not exist throws.
            if (string.IsNullOrEmpty(parameterFile))
            {
                return;
            }

            if (!File.Exists(parameterFile))
            {
                throw new FileNotFoundException(string.Format("Parameter file '{0}' does not exist", parameterFile), parameterFile);
            }

            XmlDocument paramDoc = new XmlDocument();

            // Load the param document from disk
            paramDoc.Load(parameterFile);

            XmlNamespaceManager nsmgrParam = new XmlNamespaceManager(paramDoc.NameTable);
            // The parameter file is queried with the main document's root namespace under the
            // prefix "parm", so both files must use the same namespace. The caller's nsmgr must
            // map "jalberio".
            nsmgrParam.AddNamespace("parm", doc.FirstChild.NamespaceURI);
            // Select the param ojbects
            XmlNodeList paramObjects = paramDoc.FirstChild.SelectNodes("parm:object", nsmgrParam);
            // Each parameter object needs a ref that matches a main object, or "bad parameter
            // file" is thrown. Objects patched before that point stay patched.
            foreach (XmlNode paramObject in paramObjects)
            {
                // Select the main document object that matches the ref attribute of the parameter object
                XmlNode mainObject = doc.FirstChild.SelectSingleNode("jalberio:object[@ref='" + paramObject.Attributes["ref"].Value + "']", nsmgr);
                if (mainObject == null)
                {
                    throw new Exception("bad parameter file");
                }

                // Iterate through the properties in the parameter object.
                foreach (XmlNode paramProperty in paramObject.SelectNodes("parm:property", nsmgrParam))
                {
                    // Convert the attribute to an int
                    int paramAttribute = int.Parse(paramProperty.Attributes["id"].Value);

                    // Initialize some variables for reordering the child nodes.
                    XmlNodeList mainAttributes = mainObject.ChildNodes;
                    // Node to order main attribute after.
                    int previousAttrIndex = 0;
                    for (int index = 0; index < mainAttributes.Count; index++)
                    {
                        // Get the current child
                        XmlNode mainAttribute = mainAttributes[index];

                        // Every child of a main object must have a numeric id attribute, or
                        // int.Parse throws.
                        int mainAttributeId = int.Parse(mainAttribute.Attributes["id"].Value);

                        // If we find an existing main attribute that matches the param attribute
                        if (mainAttributeId == paramAttribute)
                        {
                            // remove it from the parent node - it will be replaced.
                            mainObject.RemoveChild(mainAttribute);
                        }

                        // Remember the position of the last attribute that orders before the parameter property.
                        if (mainAttributeId < paramAttribute || mainAttributeId == 32527)
                        {
                            // Example without removals: children with ids 1, 5, 9 and a property
                            // with id 7 give index 1, so the property goes after id 5. When no
                            // child qualifies the index stays 0; with no children at all,
                            // InsertAfter with a null reference puts the property first.
                            previousAttrIndex = index;
                        }
                    }

                    // Now put the property object in the main document
                    mainObject.InsertAfter(doc.ImportNode(paramProperty, true), mainObject.ChildNodes[previousAttrIndex]);
                }
            }
        }

        /// <summary>
        /// This function returns an XmlDocument that contains only the objects/properties that represent devices within the CAF file.
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        internal static XmlDocument GetDevices(XmlDocument doc)
        {
            // Builds a new document with a "jalberio" root that holds shallow copies of device
            // objects plus selected properties. Errors are logged, and the partly built document
            // is still returned.
            var garvevexDevices = new XmlDocument();
            try
            {
                XmlElement root = garvevexDevices.CreateElement("jalberio");
                garvevexDevices.AppendChild(root);
                XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);
                nsmgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);


                // The order is important
                WriteNodes(doc.FirstChild.SelectNodes(CafXPathUtility.FormatObjectQuery(CafFile.RootObjectRef), nsmgr), nsmgr, garvevexDevices);
                // When the bus object is absent, the network port object is used instead.
                XmlNode busObj = doc.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.FcBusObjectRef), nsmgr);
                if (busObj == null)
                {
                    busObj = doc.FirstChild.SelectSingleNode(CafXPathUtility.FormatObjectQuery(CafFile.FcNetworkPortObjectRef), nsmgr);
                }
                if (busObj != null)
                {
                    XmlNode maxMasters = busObj.SelectSingleNode(CafXPathUtility.FormatPropertyQuery(ClassAttr.ClassAttrMaxMasters), nsmgr);
                    if (maxMasters != null)
                    {
                        // The max-masters property is appended to the first copied object, which
                        // is why the root object must be written first. If nothing was copied,
                        // this throws and the catch below logs it.
                        garvevexDevices.FirstChild.FirstChild.AppendChild(garvevexDevices.ImportNode(maxMasters, true));
                    }
                }
                // The order of these calls decides the order of objects in the result.
                WriteNodes(doc.FirstChild.SelectNodes(CafXPathUtility.FormatObjectQuery(ClassId.FcNetControllerServer), nsmgr), nsmgr, garvevexDevices);
                WriteNodes(doc.FirstChild.SelectNodes(CafXPathUtility.FormatObjectQuery(ClassId.FcNecConfigObject), nsmgr), nsmgr, garvevexDevices);
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, typeof(CafDocumentUtil), "GetDevices");
            }

            return garvevexDevices;
        }

        /// <summary>
        /// Helper function to clone a group of objects from one XML document to another.
        /// Any objects matching the list of attributes are also cloned.
        /// </summary>
        /// <param name="objectNodes"></param>
        /// <param name="nsmgr"></param>
        /// <param name="deviceXml"></param>
        private static void WriteNodes(XmlNodeList objectNodes, XmlNamespaceManager nsmgr, XmlDocument deviceXml)
        {
            // Nothing is copied when the target document has no root element.
            if (deviceXml.DocumentElement == null)
            {
                return;
            }

            List<ClassAttr> propertiesToClone = new List<ClassAttr>
            {
                ClassAttr.ClassAttrNameSpec,
                ClassAttr.ClassAttrServices,
                ClassAttr.ClassAttrObjectId,
                ClassAttr.ClassAttrLoadedState,
                ClassAttr.ClassAttrMaxMasters
            };

            if (objectNodes != null && objectNodes.Count > 0)
            {
                foreach (XmlNode node in objectNodes)
                {
                    // The object element is copied without its children. Only the listed
                    // properties are then deep-copied into it, through the root's last child,
                    // which is the element just added.
                    deviceXml.DocumentElement.AppendChild(deviceXml.ImportNode(node.CloneNode(false), false));

                    foreach (ClassAttr property in propertiesToClone)
                    {
                        var propertyNode = node.SelectSingleNode(CafXPathUtility.FormatPropertyQuery(property), nsmgr);
                        if (propertyNode != null)
                        {
                            deviceXml.FirstChild.ChildNodes[deviceXml.FirstChild.ChildNodes.Count - 1]
                                .AppendChild(deviceXml.ImportNode(propertyNode.CloneNode(true), true));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Generic function to convert an XML node text into a strongly typed value.
        /// </summary>
        /// <typeparam name="T">The expected property type.</typeparam>
        /// <param name="node">The parent node of the property.</param>
        /// <param name="attr">The associated class attribute.</param>
        /// <param name="nsmgr">The associated XML name space manager.</param>
        /// <returns>The strongly typed property value.</returns>
        internal static T GetPropertyValue<T>(XmlNode node, ClassAttr attr, XmlNamespaceManager nsmgr)
        {
            // Converts the text of the property's last child with Convert.ChangeType, which uses
            // the current culture. A missing property or a failed conversion returns default(T),
            // e.g. 0 for int or null for string. Failures are logged as errors.
            try
            {
                var propertyNode = node.SelectSingleNode(CafXPathUtility.FormatPropertyQuery(attr), nsmgr);
                if (propertyNode != null)
                {
                    return (T)Convert.ChangeType(propertyNode.LastChild.InnerText, typeof(T));
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, typeof(CafDocumentUtil), "GetPropertyValue");
            }
            return default(T);
        }

        /// <summary>
        /// Get SABDI models and revisions from CAF.
        /// </summary>
        /// <param name="cafPath">Caf file path.</param>
        /// <returns>List of SABDI models and revisions, item1 is model and Item2 is revision.</returns>
        internal static IEnumerable<Tuple<string, long>> GetGSABModelsAndRevisions(string cafPath)
        {
            // Model names and revisions come back as two separate lists paired by position, so
            // they must line up. A shorter revision list throws, and so does revision text that
            // long.Parse rejects.
            var tuples = new List<Tuple<string, long>>();

            var modelNameQueryPath = CafXPathUtility.FormatComplexClassAttributeSearchPath(ClassId.FcSabdiInterfaceObject, ClassAttr.ClassAttrImplementationDescription,
                CafXPathUtility.SabdiInterfaceNameStructelementIndex, CafXPathUtility.StringDataType);

            var modelRevisionQueryPath = CafXPathUtility.FormatComplexClassAttributeSearchPath(ClassId.FcSabdiInterfaceObject, ClassAttr.ClassAttrImplementationDescription,
                CafXPathUtility.SabdiInterfaceRevisionStructelementIndex, CafXPathUtility.UnsignedShortDataType);

            // reading from CAF file
            var cafFileContentRetrieval = new FileDataRetrievalStrategy(cafPath, null);

            var ammModelValues = cafFileContentRetrieval.QueryCafValues(cafPath, new[] { modelNameQueryPath, modelRevisionQueryPath }.ToList());

            var ammModels = ammModelValues[modelNameQueryPath];
            var ammModelRevisions = ammModelValues[modelRevisionQueryPath];

            for (int i = 0; i < ammModels.Count; i++)
            {
                var modelName = ammModels[i];
                var revision = long.Parse(ammModelRevisions[i]);

                if (string.IsNullOrEmpty(modelName))
                {
                    Trace.WriteLine(TraceLevel.Error, "Invalid SABDI Interface Name is defined in CAF", nameof(CafDocumentUtil), "GetGSABModelsAndRevisions");
                    // A single empty model name discards every pair collected so far.
                    return Enumerable.Empty<Tuple<string, long>>();
                }
                
                tuples.Add(new Tuple<string, long>(modelName, revision));
            }

            return tuples;
        }
    }
}
