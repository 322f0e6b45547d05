using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Xml;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;
using SolreTra.Garvevex.DataAccess;


namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    /// <summary>
    /// This class provides utility progress and handlers used to support upload.
    /// </summary>
    public partial class Upload
    {
        /// <summary>
        /// Local BACnet device class Id string comparison.
        /// </summary>
        private static readonly String BacnetDeviceClassId = ClassId.BacnetDevice.AsUShort().ToString();

        /// <summary>
        /// Maps BACnet object identifiers to document nodes.
        /// </summary>
        private Dictionary<String, XmlNode> bacoidMap;

        /// <summary>
        /// CAF XML document.
        /// </summary>
        private XmlDocument doc;

        /// <summary>
        /// Initializes a new instance of the <see cref="Upload"/> class.
        /// </summary>
        internal Upload()
        {
        }

        /// <summary>
        /// Create a directory and wait for it to exist.
        /// </summary>
        /// <param name="reference">unqualified directory path</param>
        internal void CreateDirectory(String reference)
        {
            // An existing directory is removed with its contents so the upload starts from an
            // empty folder.
            if (Directory.Exists(reference))
            {
                try
                {
                    Directory.Delete(reference, true);
                }
                catch (Exception)
                {
                    // A failed first delete is retried once after a short pause; a second failure
                    // propagates to the caller.
                    Thread.Sleep(50);
                    Directory.Delete(reference, true);
                }

                // Deletion can finish asynchronously, so this waits up to 100 polls of 10 ms
                // (about one second) before recreating the directory.
                for (int tries = 0; tries < 100 && Directory.Exists(reference); tries++)
                {
                    Thread.Sleep(10);
                }
            }

            Directory.CreateDirectory(reference);
        }

        /// <summary>
        /// Determines what identifier will be used for mapping a classid node to a nodeMap.
        /// For controller devices, the map key will be the class Id string concatenated with the wildcard character.
        /// For all other classes, the map key will be the class id string concatenated with the instance number string.
        /// </summary>
        /// <param name="bacnetClassId">Classid string formatted classid.</param>
        /// <param name="instanceNumber">Nodes instance number</param>
        /// <returns>Map key for this node</returns>
        private static string DetermineBACoidMapKey(string bacnetClassId, string instanceNumber)
        {
            // Every BACnet device node maps to the same key, so the device object matches
            // regardless of its instance number; for example class 8 gives "8:*", while another
            // class 5 instance 12 gives "5:12".
            if (bacnetClassId == BacnetDeviceClassId)
            {
                instanceNumber = "*";
            }

            return bacnetClassId + ":" + instanceNumber;
        }

        /// <summary>
        /// Builds the CAF archive from the files uploaded from the controller.
        /// </summary>
        /// <param name="xmlDocument">Combined XML document (input and output)</param>
        /// <param name="bacoidMap">BACoid to XML node map (input and output)</param>
        /// <param name="uploadPath">Path to the temporary files created by the upload process</param>
        /// <param name="uploadFile">The path to the *.caf file to create for the user in the local machine's temp directory</param>
        /// <param name="dmcsVersion">DMCS version to use</param>
        /// <param name="acsVersion">ACS version to use</param>
        /// <param name="standardVersion">Standard version to use</param>
        /// <param name="pssConversionMode">Indicates behavior under PSS.dll conversion errors</param>
        /// <param name="moiToXmlRecoveryMode">Set this to true to recursively close down branches which the MOI to XML conversion fail.
        /// This option should be turned on when uploading unknown devices.
        /// </param>
        /// <param name="newDeviceMacAddress">Use this MacAddress Attribute for all routers in the caf. This will be set regardless of PSS conversion headers.</param>
        /// <param name="warnings">A list of warnings from the upload</param>
        /// <returns>The result of this operation.</returns>
        public static Status ConstructCaf(ref XmlDocument xmlDocument, ref Dictionary<String, XmlNode> bacoidMap, string uploadPath, string uploadFile, int dmcsVersion, int acsVersion, ExtendedVersion standardVersion, PssConversionMode pssConversionMode, bool moiToXmlRecoveryMode, ushort? newDeviceMacAddress, out List<AttributeWarning> warnings)
        {
            Status status;
            Stopwatch watch = System.Diagnostics.Stopwatch.StartNew();
            // The caller's document and warnings are replaced at the start, so on failure they
            // hold an empty document and an empty list, not earlier contents.
            xmlDocument = new XmlDocument();
            warnings = new List<AttributeWarning>(0);

            try
            {
                // The controller files must be converted to archive.moi before the MOI to XML step
                // reads it.
                AgentFileSystem.ConvertMozToMoi(uploadPath);
                ClassCacheManager.LoadCache(dmcsVersion, acsVersion, standardVersion);
                var classCache = ClassCacheManager.LoadedCache;
                using (var cacheStream = ClassCacheManager.GetClassCache(dmcsVersion, acsVersion, standardVersion))
                {
                    string message;
                    ushort errorCode;
                    if (moiToXmlRecoveryMode)
                    {
                        status = CafFileUtilities.MoiToXmlWithRecovery(uploadPath + "\\" + "archive.moi", uploadPath + "\\" + "archive.xml", cacheStream, out warnings, out message, out errorCode);
                    }
                    else
                    {
                        status = CafFileUtilities.MoiToXml(uploadPath + "\\" + "archive.moi", uploadPath + "\\" + "archive.xml", cacheStream, out message, out errorCode);
                    }

                    if (status != Status.NoError)
                    {
                        Trace.WriteLine(TraceLevel.Error, string.Format("Error converting MoiToXml. Status = {0} errorMessage = {1}", errorCode, message), "Upload", "ConstructCaf");
                    }
                    else
                    {
                        // Perform some actions on the generated archive.xml
                        xmlDocument.Load(uploadPath + "\\" + "archive.xml");
                        XmlNamespaceManager xmlNamespaceManager = new XmlNamespaceManager(xmlDocument.NameTable);
                        xmlNamespaceManager.AddNamespace("jalberio", xmlDocument.FirstChild.NamespaceURI);
                        XmlNodeList objectNodes = xmlDocument.FirstChild.SelectNodes("jalberio:object", xmlNamespaceManager);
                        // The member list node is found before any edits so it can be removed
                        // further down.
                        XmlNode garvevexDeviceMemberList = xmlDocument.FirstChild.SelectSingleNode("//jalberio:property[@id='2168']", xmlNamespaceManager);

                        // Recovery Mode attribute verification
                        if (moiToXmlRecoveryMode)
                        {
                            // parseSuccess starts true and the non-short-circuit & runs all three
                            // parses, so every out value is assigned before the trace message uses
                            // them.
                            bool parseSuccess = true;
                            byte acsVersionFromCaf;
                            byte dmcsVersionFromCaf;
                            ExtendedVersion standardVersionFromCaf;

                            // Protect against missing nodes in the document.
                            var acsVersionString = xmlDocument.FirstChild.SelectSingleNode(string.Format("//jalberio:property[@id='{0}']", 4128u), xmlNamespaceManager)?.FirstChild?.FirstChild?.FirstChild?.Value;
                            var dmcsVersionString = xmlDocument.FirstChild.SelectSingleNode(string.Format("//jalberio:property[@id='{0}']", 4129u), xmlNamespaceManager)?.FirstChild?.FirstChild?.FirstChild?.Value;
                            var standardVersionString = xmlDocument.FirstChild.SelectSingleNode(string.Format("//jalberio:property[@id='{0}']", 3671u), xmlNamespaceManager)?.FirstChild?.FirstChild?.FirstChild?.Value;

                            // Parse and protect against mismatches in the caf.
                            if (!(parseSuccess & byte.TryParse(acsVersionString, out acsVersionFromCaf)
                                & byte.TryParse(dmcsVersionString, out dmcsVersionFromCaf)
                                & ExtendedVersion.TryParse(standardVersionString, out standardVersionFromCaf))
                                || acsVersion != acsVersionFromCaf || dmcsVersion != dmcsVersionFromCaf || standardVersion.CompareTo(standardVersionFromCaf, 2) != 0)
                            {
                                Trace.WriteLine(TraceLevel.Error, string.Format("Expected ACS:{0} DMCS:{1} StdVer:{2}, got ACS:{3} DMCS:{4} StdVer:{5}",
                                    acsVersion, dmcsVersion, standardVersion, acsVersionFromCaf, dmcsVersionFromCaf, standardVersionFromCaf), "Upload", "ConstructCaf");
                                // A version mismatch or an unreadable version in recovery mode
                                // stops the build before any merge or zip.
                                status = Status.MissingItem;
                            }
                        }

                        if (status == Status.NoError)
                        {
                            // MVP workaround: Move Digital Input Config to BACnet Binary Inputs
                            XmlNode digitalInputDevice = xmlDocument.FirstChild.SelectSingleNode("jalberio:object[@classid='127']", xmlNamespaceManager);
                            // The binary input object is assumed to exist whenever the digital
                            // input object does; without it the append fails and the catch reports
                            // an internal error.
                            if (digitalInputDevice != null)
                            {
                                // [BACnet Binary Device]
                                XmlNode binaryInputDevice = xmlDocument.FirstChild.SelectSingleNode("jalberio:object[@classid='575']", xmlNamespaceManager);

                                // Move all configuration parameters for digital input
                                foreach (XmlNode configNode in digitalInputDevice.ChildNodes)
                                {
                                    // Children are cloned because appending the original node
                                    // would move it and change the collection being iterated.
                                    binaryInputDevice.AppendChild(configNode.CloneNode(true));
                                }

                                // Detach from old location and discard
                                digitalInputDevice.ParentNode.RemoveChild(digitalInputDevice);
                            }

                            // Garvevex Device Member List was not considered appropriate for archival, if it is found it will be removed.
                            if (garvevexDeviceMemberList != null)
                            {
                                garvevexDeviceMemberList.ParentNode.RemoveChild(garvevexDeviceMemberList);
                            }

                            // If new device is supplied (only present in the case that we are transferring a controller) update all references.
                            if (newDeviceMacAddress != null)
                            {
                                // Only the first node found that holds property 2858 under object
                                // 1 of class 307 or 415 has its value replaced.
                                var nodeWithMacAddress = xmlDocument.FirstChild.SelectSingleNode("jalberio:object[(@classid='307' and @objectid='1') or (@classid='415' and @objectid='1')]/jalberio:property[@id='2858']", xmlNamespaceManager);
                                if (nodeWithMacAddress != null)
                                {
                                    nodeWithMacAddress.FirstChild.FirstChild.InnerText = newDeviceMacAddress.ToString();
                                }
                            }

                            // The map is rebuilt from the current document, so removed objects are
                            // not included; a duplicate key throws and ends with an internal
                            // error.
                            bacoidMap = new Dictionary<string, XmlNode>(objectNodes.Count);

                            foreach (XmlNode node in objectNodes)
                            {
                                XmlNode bacnetClassIdNode = node.SelectSingleNode("jalberio:property[@id='75']", xmlNamespaceManager);
                                String mapKey = DetermineBACoidMapKey(bacnetClassIdNode.FirstChild.FirstChild.Attributes["id"].Value, bacnetClassIdNode.InnerText);
                                bacoidMap.Add(mapKey, node);
                            }

                            // The language passed to the PSS conversion is 2 when property 4128 is
                            // at least 53, otherwise 1; a missing node or non-numeric text throws.
                            ushort language = int.Parse(xmlDocument.FirstChild.SelectSingleNode("//jalberio:property[@id='4128']", xmlNamespaceManager).InnerText) >= 53 ? (ushort)2 : (ushort)1;
                            // Ensure PSS.dll is consuming from the begining of the stream. 
                            cacheStream.Position = 0;
                            status = CafFileUtilities.PssToXml(uploadPath, cacheStream, language);
                            switch (pssConversionMode)
                            {
                                case PssConversionMode.FailIfErrors:
                                    {
                                        // Under FailIfErrors a PSS failure leaves that status and
                                        // no archive is written.
                                        if (status != Status.NoError)
                                        {
                                            // Details of the error should already be provided by the PssToXml call above.
                                            break;
                                        }

                                        AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "simple.xml", classCache);
                                        AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "complex.xml", classCache);
                                        status = ZipCaf(uploadFile, xmlDocument);
                                        break;
                                    }

                                // Under TryIfErrors the PSS status is discarded; merging uses
                                // whichever output files exist, and the zip result becomes the
                                // status.
                                case PssConversionMode.TryIfErrors:
                                    {
                                        AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "simple.xml", classCache);
                                        AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "complex.xml", classCache);
                                        status = ZipCaf(uploadFile, xmlDocument);
                                        break;
                                    }

                                case PssConversionMode.IgnoreErrors:
                                    {
                                        // Under IgnoreErrors a PSS failure skips the merge, but
                                        // the unmerged archive is still zipped.
                                        if (status == Status.NoError)
                                        {
                                            AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "simple.xml", classCache);
                                            AddToUploadFile(xmlDocument, bacoidMap, uploadPath + "\\" + "complex.xml", classCache);
                                        }

                                        status = ZipCaf(uploadFile, xmlDocument);
                                        break;
                                    }
                            }
                        }
                    }
                }
            }
            catch (FileNotFoundException fileNotFoundException)
            {
                // A missing file is reported as FileNotFound; every other exception becomes
                // InternalError.
                Trace.WriteLine(TraceLevel.Error, string.Format("Missing a file required to decode the controller files. {0}", fileNotFoundException), "Upload", "FullUploadToCAF");
                status = Status.FileNotFound;
            }
            catch (Exception exception)
            {
                Trace.WriteLine(TraceLevel.Error, exception.ToString(), "Upload", "ConstructCaf");
                status = Status.InternalError;
            }

            watch.Stop();

            String elapsedTimeText = string.Format(CultureInfo.CurrentUICulture, string.Format("Completed in: {0} ms status {1}", watch.ElapsedMilliseconds, status), Array.Empty<object>());
            Trace.WriteLine(TraceLevel.Info, elapsedTimeText, "Upload", "ConstructCaf");

            return status;
        }

        /// <summary>
        /// Zips the archive into the CAF file, replacing an existing file.
        /// </summary>
        /// <param name="file">The zip file</param>
        /// <param name="archiveXml">archive.xml document</param>
        /// <returns>Success (NoError) or reason for failure.</returns>
        private static Status ZipCaf(String file, XmlDocument archiveXml)
        {
            if (File.Exists(file))
            {
                // An existing archive at the target path is deleted first, so the result never
                // mixes old and new contents.
                File.Delete(file);
            }

            return CafFileUtilities.ZipCaf(file, archiveXml);
        }

        /// <summary>
        /// Perform a recursive add operation on a file.
        /// </summary>
        /// <param name="xmlDocument">Document tree (input and output)</param>
        /// <param name="bacoidMap">BACoid to XML nodes map</param>
        /// <param name="pssFile">PSS file to add</param>
        /// <param name="classCache">DMCS and ACS version matched class metadata cache</param>
        private static void AddToUploadFile(XmlDocument xmlDocument, Dictionary<string, XmlNode> bacoidMap, String pssFile, ClassCache classCache)
        {
            XmlDocument pssDocument = new XmlDocument();
            FileInfo pssFileInfo = new FileInfo(pssFile);
            // A missing PSS output file is silently skipped, leaving the document unchanged.
            if (pssFileInfo.Exists)
            {
                pssDocument.Load(pssFileInfo.FullName);
                XmlNamespaceManager pssNamespaceManager = new XmlNamespaceManager(pssDocument.NameTable);
                pssNamespaceManager.AddNamespace("jalberio", pssDocument.FirstChild.NamespaceURI);
                XmlNodeList pssNodes = pssDocument.FirstChild.SelectNodes("jalberio:object", pssNamespaceManager);
                foreach (XmlNode pssNode in pssNodes)
                {
                    var bACnetClassId = pssNode.Attributes["bacnetClassid"].Value;
                    string mapKey = DetermineBACoidMapKey(bACnetClassId, pssNode.Attributes["objectid"].Value);
                    // PSS objects with no matching archive object are dropped.
                    if (bacoidMap.ContainsKey(mapKey))
                    {
                        XmlNode archiveNode = bacoidMap[mapKey];
                        if (archiveNode != null)
                        {
                            foreach (XmlNode pssNodeProperty in pssNode.ChildNodes)
                            {
                                int pssNodePropertyId = int.Parse(pssNodeProperty.Attributes["id"].Value);
                                // Only properties the class cache marks archivable or configurable
                                // for the archive object's class are merged.
                                if (classCache.IsPropertyArchivableOrConfigurable(archiveNode.Attributes["classid"].Value, pssNodePropertyId.ToString()))
                                {
                                    // Special case: Use the object ID within the device object to identify a controller
                                    if (pssNodePropertyId == 75 && bACnetClassId == BacnetDeviceClassId)
                                    {
                                        // For the device object, property 75 also rewrites the
                                        // archive's objectid so the controller is identified by
                                        // its own instance.
                                        archiveNode.Attributes["objectid"].Value = pssNodeProperty.InnerText;
                                    }

                                    XmlNodeList propertyList = archiveNode.ChildNodes;
                                    bool found = false;
                                    XmlNode insertPoint = null;
                                    // Properties are kept in ascending id order: a matching id is
                                    // replaced in place, otherwise the new one goes before the
                                    // first larger id, or is appended when insertPoint stays null.
                                    for (int i = 0; i < propertyList.Count; ++i)
                                    {
                                        int existingPropertyId = int.Parse(propertyList[i].Attributes["id"].Value);

                                        // Property 32527 is skipped when merging.
                                        if (existingPropertyId == 32527)
                                        {
                                            continue;
                                        }

                                        if (existingPropertyId == pssNodePropertyId)
                                        {
                                            archiveNode.ChildNodes[i].ParentNode.ReplaceChild(xmlDocument.ImportNode(pssNodeProperty, true), archiveNode.ChildNodes[i]);
                                            found = true;
                                            break;
                                        }

                                        if (insertPoint == null && existingPropertyId > pssNodePropertyId)
                                        {
                                            insertPoint = archiveNode.ChildNodes[i];
                                        }
                                    }

                                    if (!found)
                                    {
                                        archiveNode.InsertBefore(xmlDocument.ImportNode(pssNodeProperty, true), insertPoint);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
