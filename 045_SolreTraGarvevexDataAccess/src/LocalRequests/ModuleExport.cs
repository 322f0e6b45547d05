using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.Garvevex.DataAccess.MOZProcessing.Download;
using SolreTra.Garvevex.DataAccess.Synchronization.Common.Compression;
using SolreTra.Garvevex.DataAccess.Synchronization.Operation;
using SolreTra.Garvevex.MSIClientLib.Configuration;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;
using System.Security.Permissions;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution.BUS;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Handles Export fuctionality for Garvevex modules.
    /// </summary>
    // ReSharper disable once InconsistentNaming
    internal class ModuleExport
    {
        // this is for external interface functions (system specific)
        private readonly IFdbStoredProcedures procs;

        // reference and version for standards table
        private const string STANDARDS_TABLE_REF = "FEC1/Standards Table";
        // reference and version for the device
        private const string FEC_DEVICE_REF = "FEC1";
        /// <summary>
        /// Written as classVersion on the device object that AddDeviceToStandards builds.
        /// </summary>
        private const string FEC_DEVICE_VERSION = "1.0";

        // attribute IDs used when building the CAF file (TSV)
        private const string StateTextAttr = "110";
        /// <summary>
        /// These four property IDs are stripped from module objects by CleanExportedModule.
        /// </summary>
        private const string UserModifiedAttr = "3373";
        private const string BacnetExposedAttr = "3807";
        private const string UserNameAttr = "2390";

        internal ModuleExport(IFdbStoredProcedures procs)
        {
            this.procs = procs;
        }

        /// <summary>
        /// Runs the two exports in order, and a module export failure stops the FEC export. Either
        /// failure is traced and rethrown wrapped, so files written before the failure stay on
        /// disk.
        /// </summary>
        internal void Export(string fddItemRef, string destFilenameAndPath, bool cleanModule, string systemDbId)
        {
            try
            {
                ExportModule(fddItemRef, destFilenameAndPath, cleanModule);
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, "ModuleExport", "Export");
                throw new ApplicationException("ExportModule Exception.", e);
            }

            try
            {
                ExportFEC(fddItemRef, destFilenameAndPath, systemDbId);
            }
            catch (Exception e)
            {
                Trace.WriteLine(TraceLevel.Error, e, "ModuleExport", "ExportFEC");
                throw new ApplicationException("ExportFEC Exception.", e);
            }
        }

        private void ExportModule(string fddItemRef, string destFilenameAndPath, bool cleanModule)
        {
            Trace.WriteLine(TraceLevel.Info, $"Beginning module export.", "ModuleExport", "ExportModule");
            Trace.WriteLine(TraceLevel.Info, $"Item Guid: '{fddItemRef}'.", "ModuleExport", "ExportModule");

            // create the XML document that we will save to disk

            var doc = new XmlDocument();

            // open the FDD database on the specified machine
            var retval = procs.FDBGetArchive(fddItemRef, doc);

            // A nonzero return from FDBGetArchive is treated as failure and no file is written.
            if (retval == 0)
            {
                // modify the xml so that it looks like the old version.
                // we do this because tool will not take the new format.
                ModifyModuleXML(doc);

                if (cleanModule)
                    CleanExportedModule(doc);

                var file = new FileInfo(destFilenameAndPath);
                // Clears the read-only flag so that Save can overwrite an existing file.
                if (file.Exists)
                    file.IsReadOnly = false;

                // save the xml doc to disk
                // ReSharper disable once LocalizableElement
                doc.Save(destFilenameAndPath);
                Trace.WriteLine(TraceLevel.Info, $"Module export complete.", "ModuleExport", "ExportModule");
            }
            else
            {
                // we need to notify the caller that the call failed

                var errmsg = string.Format($"ExportModule export failed, error returned from FDBGetArchive: {retval}");
                throw new ApplicationException(errmsg);
            }
        }

        /// <summary>
        /// Output files sit beside destFilenameAndPath with an FEC_ prefix, so "C:\out\AHU.xml"
        /// gives C:\out\FEC_AHU.tsv, .xml and .moi. The .moi is then gzipped to .moz and deleted,
        /// and WriteMOIFile afterwards writes a fresh .moi from the wrapped document.
        /// </summary>
        private void ExportFEC(string fddItemRef, string destFilenameAndPath, string systemDbId)
        {
            Trace.WriteLine(TraceLevel.Info, $"Beginning FEC export.", "ModuleExport", "ExportFEC");
            Trace.WriteLine(TraceLevel.Info, $"Item Guid: '{fddItemRef}'.", "ModuleExport", "ExportFEC");

            // take the item ref for the supplied item, and look up the item ref of
            // the parent FQR object...both items are in the FDD

            if (LookupParent("FQR", fddItemRef, out Guid parentItemRef) == false)
            {
                // FDBLookupParent failed, so bail out...legacy error handling
                var errmsg = $"ExportFEC LookupParent failed.";
                throw new ApplicationException(errmsg);
            }
            Trace.WriteLine(TraceLevel.Info, $"Parent Item ID: '{parentItemRef.ToString().ToUpper()}'", "ModuleExport", "ExportFEC");

            // now we can get the original XML archived for the parent FQR item,
            // which contains the FEC device that we need to extract
            var doc = new XmlDocument();
            var retval = procs.FDBGetArchive(Convert.ToString(parentItemRef), doc);

            if (retval == 0)
            {
                // modify the xml so that it details the extraction we are doing
                const string nsPrefix = "m"; // prefix for the FEC namespace
                var nsMgr = new XmlNamespaceManager(doc.NameTable);
                nsMgr.AddNamespace(nsPrefix, "http://solretra.com/GarvevexIII/2002/3/Core");

                // Hardware stripping runs before refs are made device-relative, and the TSV is
                // written from that stripped and relative document.
                RemoveHardwareFromFECXML(doc, nsPrefix, nsMgr);

                // strip out all of the FQR/FEC references from the
                // XML document. we want just the FEC object
                RemoveDeviceFromFECXML(doc);

                var destDirectoryName = Path.GetDirectoryName(destFilenameAndPath);
                var destFilename = Path.GetFileNameWithoutExtension(destFilenameAndPath);
                destFilename = Path.Combine(destDirectoryName, $"FEC_{destFilename}");

                // write the tsv file
                var fileName = $"{destFilename}.tsv";
                var file = new FileInfo(fileName);
                if (file.Exists)
                    file.IsReadOnly = false;

                // Written before WrapWithControlSeq prepends the device and standards table
                // objects, so those objects never appear in the TSV.
                WriteTSVFile(doc, fileName);

                // add the control sequence standards table and device to the document
                if (WrapWithControlSeq(doc))
                {
                    var destLename = $"{destFilename}.xml";
                    var destFileInfo = new FileInfo(destLename);
                    if (destFileInfo.Exists)
                        destFileInfo.IsReadOnly = false;

                    // save the xml doc to disk
                    // ReSharper disable once LocalizableElement
                    doc.Save(destLename);
                    Trace.WriteLine(TraceLevel.Info, $"FEC export complete.", "ModuleExport", "ExportFEC");

                    var moiFileName = $"{destFilename}.moi";
                    var moiFileInfo = new FileInfo(moiFileName);
                    if (moiFileInfo.Exists)
                        moiFileInfo.IsReadOnly = false;

                    // The .moz is built from the system database item and not from this document.
                    // The later WriteMOIFile leaves an uncompressed .moi of the FEC document next
                    // to it.
                    CreateMozFromDbItem(moiFileName, systemDbId);

                    // write the moi file
                    WriteMOIFile(doc, moiFileName);

                }
                else
                {
                    throw new ApplicationException("ExportFEC export failed.");
                }
            }
            else
            {
                // we need to notify the caller that the call failed
                var errmsg = $"ExportFEC export failed, error returned from FDBGetArchive: {retval}";
                throw new ApplicationException(errmsg);
            }
        }

        /// <summary>
        /// Returns the part of the first object's ref before the first '.'; for "A1.B2.C3" it
        /// returns "A1". Any failure, including no objects or a ref without '.', is traced and
        /// gives an empty string.
        /// </summary>
        private string GetLeadElementString(XmlDocument doc)
        {
            var nodeValue = "";
            XmlAttributeCollection attributes = null;
            XmlNodeList nodes = null;

            try
            {
                // get a list of possible paths from the supplied reference...
                // this should grab the object tags
                var nsMgr = new XmlNamespaceManager(doc.NameTable);
                // The prefix is bound to the namespace of the document's first child, so the XPath
                // matches whatever namespace the archive uses.
                nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
                nodes = doc.SelectNodes("//jalberio:object", nsMgr);

                // ReSharper disable once PossibleNullReferenceException
                attributes = nodes[0].Attributes;
                var refAttributeValue = attributes.GetNamedItem("ref").Value;

                return refAttributeValue.Substring(0, refAttributeValue.IndexOf('.'));
            }
            catch (XmlException xe)
            {
                // we will allso dump the arraylist contents

                nodeValue = "GetLeadElementString XMLException: " + xe;
                Trace.WriteLine(TraceLevel.Error, nodeValue, "ModuleExport", "GetLeadElementString");

                if (nodes != null)
                {
                    Trace.WriteLine(TraceLevel.Error, "Object Classes count: " + nodes.Count, "ModuleExport", "GetLeadElementString");
                    Trace.WriteLine(TraceLevel.Error, "Object Classes: " + nodes, "ModuleExport", "GetLeadElementString");
                }

                if (attributes != null)
                {
                    Trace.WriteLine(TraceLevel.Error, "Attribute Collection: " + attributes, "ModuleExport", "GetLeadElementString");
                }

                return string.Empty;
            }
            catch (Exception ex)
            {
                // we will just dump string

                nodeValue = "GetLeadElementString Exception: " + ex;
                Trace.WriteLine(TraceLevel.Error, nodeValue, "ModuleExport", "GetLeadElementString");

                return string.Empty;
            }
        }

        /// <summary>
        /// Removes every occurrence of "&lt;lead&gt;." that is not the tail of a longer name from
        /// the whole serialized XML, not only in ref attributes, then reloads it. When no lead
        /// element is found the document is left unchanged.
        /// </summary>
        private void ModifyModuleXML(XmlDocument doc)
        {
            var leadelem = GetLeadElementString(doc);

            if (leadelem == string.Empty)
            {
                return;
            }

            var restOfXML = Regex.Replace(doc.OuterXml, "(?<![\\w./-])" + Regex.Escape(leadelem + "."), "");
            doc.RemoveAll();
            doc.LoadXml(restOfXML);
        }

        private string[] SplitReference(string theRef)
        {
            return theRef.Split(new[] { '.' });
        }

        // build the full object name representing the object at the lowest level of the
        // reference
        private string BuildFullName(StringDictionary theDict, string[] splitRef)
        {
            var retName = "";
            foreach (var s in splitRef)
            {
                if (theDict.ContainsKey(s))
                {
                    retName = retName + theDict[s] + ".";
                }
                else
                {
                    Trace.WriteLine(TraceLevel.Error, "Warning - object with ref: " + s + " not found in string dictionary.", "ModuleExport", "BuildFullName");
                }
            }

            retName = retName.TrimEnd(new[] { '.' });
            return retName;
        }

        /// <summary>
        /// Writes one "fullName&lt;TAB&gt;ref" line per object in document order. Objects with no
        /// standard name, attribute ID or class 575 are skipped. The writer is not disposed if a
        /// lookup throws.
        /// </summary>
        private void WriteTSVFile(XmlDocument doc, string fname)
        {
            // create search strings
            var standardNameSearch = "descendant::jalberio:property[@id=\"3670\"]";
            var attrIdSearch = "descendant::jalberio:property[@id=\"3365\"]";

            // create the dictionary we will use to store lookups by reference
            var dict = new StringDictionary();

            // Create the file
            var sw = new StreamWriter(fname);

            // Now get a list of all objects in this file
            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
            var nodeIter = doc.SelectNodes("//jalberio:object", nsMgr);
            foreach (XmlNode node in nodeIter)
            {
                // get the ref for this object

                var refAttributeValue = node.Attributes.GetNamedItem("ref").Value;
                var classId = node.Attributes.GetNamedItem("classid").Value;

                // split out into an array
                var splitRef = SplitReference(refAttributeValue);

                // we will need to find a property list

                // try standard names first
                var refList = node.SelectNodes(standardNameSearch, nsMgr);
                int enumSetId = 0; int enumMemberId = 0;
                // The standard name is used only when its enum member is nonzero. Otherwise the
                // attribute-ID property is tried next.
                if (refList.Count != 0)
                {
                    // object has std name

                    var propNode = refList[0].FirstChild.FirstChild;
                    enumSetId = Convert.ToInt32(propNode.Attributes.GetNamedItem("set").Value);
                    enumMemberId = Convert.ToInt32(propNode.InnerText);
                }

                string objectName;
                if (refList.Count != 0 && enumMemberId != 0)
                {
                    objectName = LookupNameFromEnum(enumSetId, enumMemberId);
                }
                else
                {
                    refList = node.SelectNodes(attrIdSearch, nsMgr);
                    if (refList.Count != 0)
                    {
                        // Object has no std name, but does have attribute ID (user ID)

                        var propNode = refList[0].FirstChild.FirstChild;
                        enumSetId = Convert.ToInt32(propNode.Attributes.GetNamedItem("set").Value);
                        enumMemberId = Convert.ToInt32(propNode.InnerText);

                        // A failed lookup returns "ERROR", which goes into the file as the name.
                        objectName = LookupNameFromEnum(enumSetId, enumMemberId);
                    }
                    else
                    {
                        // for the CS object, use "cs" for the name
                        if (classId == "575")
                        {
                            objectName = "cs";
                        }
                        else
                        {
                            Trace.WriteLine(TraceLevel.Warning, "Warning - object with ref: " + refAttributeValue + " has no std name or attr id attribute.", "ModuleExport", "WriteTSVFile");
                            continue;
                        }
                    }
                }

                // add the object to the dictionary
                if (dict.ContainsKey(splitRef[splitRef.Length - 1]))
                {
                    // The last ref segment is the key, so a later object with the same last
                    // segment replaces the earlier name for all following lines.
                    dict.Remove(splitRef[splitRef.Length - 1]);
                }

                dict[splitRef[splitRef.Length - 1]] = objectName;

                // build the full object name
                var fullName = BuildFullName(dict, splitRef);

                // write out to the file
                sw.WriteLine(fullName + "\t" + refAttributeValue);
            }

            sw.Flush();
            sw.Close();
        }

        /// <summary>
        /// Prefixes every object's ref, and its device-reference value, with the device ref and
        /// '/'. With device ref "FEC1", "AV1" becomes "FEC1/AV1".
        /// </summary>
        private void ModifyFECXML(XmlDocument doc, XmlNode deviceNode)
        {
            var deviceReferenceSearch = "descendant::jalberio:property[@id=\"32527\"]";

            // we need to modify the names of all items in the tree, and make
            // them relative to the new FEC device we built, as well as change
            // all controls to note this new device
            var deviceAttributes = deviceNode.Attributes;
            var deviceRefAttribValue = deviceAttributes.GetNamedItem("ref").Value;

            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
            var nodeIter = doc.SelectNodes("//jalberio:object", nsMgr);
            foreach (XmlNode node in nodeIter)
            {
                deviceAttributes = node.Attributes;
                var refAttributeValue = deviceAttributes.GetNamedItem("ref").Value;
                // Rewrites the ref even when it already carries a device prefix, so each run adds
                // another prefix.
                deviceAttributes.GetNamedItem("ref").Value = deviceRefAttribValue + @"/" + refAttributeValue;

                var refList = node.SelectNodes(deviceReferenceSearch, nsMgr);
                if (refList.Count != 0)
                {
                    // we found a device (or network) reference. change the value
                    // to show that it will now be the root item of the tree
                    var node2 = refList[0].FirstChild.FirstChild;
                    node2.InnerText = deviceRefAttribValue + @"/" + node2.InnerText;
                }
            }
        }

        /// <summary>
        /// Each helper removes or clears one kind of hardware-bound content. It runs on the parent
        /// archive before refs are rewritten.
        /// </summary>
        private void RemoveHardwareFromFECXML(XmlDocument doc, string nsPrefix, XmlNamespaceManager nsMgr)
        {
            // we need to remove any hardware points or masters that were left onthe new FEC tree,
            // since their references are not valid on the new hardware controller
            CCTArchiveHardwareObjectHelper.RemoveControlPointAndSensorAttributeValues(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveNonMSTMasterHardwareObjects(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveAdvancedObjects(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveAlarmingDefinedAttribute(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveSelectionAttributeValues(doc, nsPrefix, nsMgr);
        }

        /// <summary>
        /// Removes various properties from an exported module that will not be imported,
        /// but which may cause errors when imported.
        /// </summary>
        /// <param name="xmlDoc">The module's xml document.</param>
        private void CleanExportedModule(XmlDocument xmlDoc)
        {
            var nsMgr = new XmlNamespaceManager(xmlDoc.NameTable);
            nsMgr.AddNamespace("m", "http://solretra.com/GarvevexIII/2002/3/Core");

            // we don't want the state text
            var xPathString = $"//m:objects/m:object/m:property[@id='{StateTextAttr}'] | " +
                              $"//m:objects/m:object/m:property[@id='{UserModifiedAttr}'] | " +
                              $"//m:objects/m:object/m:property[@id='{BacnetExposedAttr}'] | " +
                              $"//m:objects/m:object/m:property[@id='{UserNameAttr}']";

            var propertiesToBeRemoved = xmlDoc.SelectNodes(xPathString, nsMgr);
            // Removes only these properties that sit directly under m:objects/m:object. Matching
            // properties nested deeper are kept.
            if (propertiesToBeRemoved != null && propertiesToBeRemoved.Count > 0)
            {
                foreach (XmlNode node in propertiesToBeRemoved.Cast<XmlNode>().ToList())
                {
                    var propertiesParentNode = node.ParentNode;
                    propertiesParentNode?.RemoveChild(node);
                }
            }
        }

        /// <summary>
        /// Drops everything up to the first '/' in each ref, so "Dev/AV1" becomes "AV1". A ref with
        /// no '/' is left unchanged because IndexOf returns -1 and curPos is 0.
        /// </summary>
        private void RemoveDeviceFromFECXML(XmlDocument doc)
        {
            var deviceReferenceSearch = "descendant::jalberio:property[@id=\"32527\"]";

            // we need to strip off the device culpert and change all the object names to all the
            // objects are relative to the device instead being some nebulous reference item in a tree
            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
            var nodeIter = doc.SelectNodes("//jalberio:object", nsMgr);
            foreach (XmlNode node in nodeIter)
            {
                var objectAttributes = node.Attributes;
                var refAttributeValue = objectAttributes.GetNamedItem("ref").Value;
                var curPos = refAttributeValue.IndexOf('/') + 1;
                refAttributeValue = refAttributeValue.Substring(curPos, refAttributeValue.Length - curPos);
                objectAttributes.GetNamedItem("ref").Value = refAttributeValue;

                var refList = node.SelectNodes(deviceReferenceSearch, nsMgr);
                if (refList.Count != 0)
                {
                    var propNode = refList[0].FirstChild.FirstChild;
                    // The device-reference property is set to the object's own shortened ref.
                    propNode.InnerText = refAttributeValue;
                }
            }

            // Remove Device Identifier and Physical Address locations from the module
            // but full path file name that might give up location and file name of .sde file 
            // The image of config tool target archive will have these two attributes that contain location and file name of .sde file 
            // When imported to a new controller, the Device Identifier and Physical Address should not be referenced
            var attributesToDelete = "/jalberio:objects/jalberio:object[@classid = '575']/jalberio:property[@id = '3894' or @id = '3926' or @id = '3927']";
            var deviceIdentifierNode = doc.SelectNodes(attributesToDelete, nsMgr);
            foreach (XmlNode node in deviceIdentifierNode.Cast<XmlNode>().ToList())
            {
                node.ParentNode.RemoveChild(node);
            }
        }

        private void ModifyStandardsXML(XmlDocument doc, XmlNode standardsNode)
        {
            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.FirstChild.NamespaceURI);
            var objectAttributes = standardsNode.Attributes;

            // set the stds table name
            objectAttributes.GetNamedItem("ref").Value = STANDARDS_TABLE_REF;

            // set the table that the dev is in
            const string xPath1 = "/jalberio:property[@id = '32527']";
            var devInTable = standardsNode.SelectSingleNode(xPath1, nsMgr);

            // if we found the device attribute, fill it in with the defualt device ref
            if (devInTable != null)
            {
                // fix the device reference
                const string xPath2 = "//jalberio:string";
                // "//" also searches the whole document, so this sets the first string element
                // found anywhere.
                var devRef = standardsNode.SelectSingleNode(xPath2, nsMgr);

                // make sure that we found the string, and fill it in
                if (devRef != null)
                {
                    devRef.InnerText = STANDARDS_TABLE_REF;
                }
            }
        }

        /// <summary>
        /// Builds a class 778 object with ref FEC1 and a 32527 property naming FEC1, and prepends
        /// it to the standards document so it becomes object 0.
        /// </summary>
        private void AddDeviceToStandards(XmlDocument document)
        {
            var ns = document.DocumentElement.NamespaceURI;

            // start with the object tag
            var objectNode = document.CreateElement("object", ns);

            var attribute = document.CreateAttribute("classid");
            attribute.Value = "778";
            objectNode.Attributes.Append(attribute);

            // save off the version...we default to 1.0 for now
            attribute = document.CreateAttribute("classVersion");
            attribute.Value = FEC_DEVICE_VERSION;
            objectNode.Attributes.Append(attribute);

            // save off the ref
            attribute = document.CreateAttribute("ref");
            attribute.Value = FEC_DEVICE_REF;
            objectNode.Attributes.Append(attribute);

            // ok, add the prop tag for device name
            var propNode = document.CreateElement("property", ns);
            objectNode.AppendChild(propNode);
            attribute = document.CreateAttribute("id");
            // save off the device name
            attribute.Value = "32527";
            propNode.Attributes.Append(attribute);
            var dataNode = document.CreateElement("data", ns);
            propNode.AppendChild(dataNode);
            var stringNode = document.CreateElement("string", ns);
            stringNode.InnerText = FEC_DEVICE_REF;
            dataNode.AppendChild(stringNode);

            // add the whole thing to the doc
            document.DocumentElement.PrependChild(objectNode);
        }

        /// <summary>
        /// Returns false when the standards table archive cannot be fetched or any step throws, and
        /// ExportFEC then fails. When it succeeds the root starts with the FEC device, then the
        /// standards table, then the original objects.
        /// </summary>
        private bool WrapWithControlSeq(XmlDocument doc)
        {
            try
            {
                // save off the whole embedded device and put it in a device control
                // sequence, along with the standards table that will be constructed
                var documentElement = doc.DocumentElement;
                var docControl = new XmlDocument();

                // we need to look up the actual ref value of the standards table.
                // it is not static in all newer systems, created off lmecfg (3.0+).
                var stdTableItemRef = FindStandardsTableItem();
                var retval = procs.FDBGetArchive(stdTableItemRef, docControl);
                if (retval != 0)
                {
                    Trace.WriteLine(TraceLevel.Info, $"WrapWithControlSeq Standards Table Object not found.", "ModuleExport", "WrapWithControlSeq");
                    return false;
                }

                // add the BACnet device & ref to the Standards Table.
                AddDeviceToStandards(docControl);
                var nsMgr = new XmlNamespaceManager(docControl.NameTable);
                nsMgr.AddNamespace("jalberio", docControl.FirstChild.NamespaceURI);
                var nodeIter = docControl.SelectNodes("//jalberio:object", nsMgr);

                // Relies on AddDeviceToStandards having prepended the device, so index 0 is the
                // new device and index 1 is the table's first original object.
                var objectNode = nodeIter[1].Clone();
                var fecObjectNode = nodeIter[0].Clone();

                // ok, we need to modify the FEC so that it is not dependent on FDD refs
                ModifyFECXML(doc, fecObjectNode);

                // we need to point at the standards table in this file
                ModifyStandardsXML(doc, objectNode);

                // add the standards tables embedded object
                documentElement.PrependChild(doc.ImportNode(objectNode, true));

                // and put the FEC device in front of it
                documentElement.PrependChild(doc.ImportNode(fecObjectNode, true));
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, "ModuleExport", "WrapWithControlSeq");
                return false;
            }

            return true;
        }

        private static void WriteMOIFile(XmlDocument doc, string fname)
        {
            try
            {
                // write the xml to the MOI file
                var status = MoiConversion.XmlToMoi(doc, fname, MoiConversionType.BIDIRECTIONAL,
                    out var errObj, out var errAttr);

                Trace.WriteLine(TraceLevel.Info, $"Conversion to moi status: {status}", "ModuleExport", "WriteMOIFile");

                // A failed conversion is traced and thrown, so the export stops.
                if (status != Status.Success)
                {
                    Trace.WriteLine(TraceLevel.Error, $"Conversion to moi failed - errorAttr: {errAttr} | errorObj: {errObj}", "ModuleExport", "WriteMOIFile");
                    throw new ApplicationException($"Conversion to moi failed: {status}");
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, "ModuleExport", "WriteMOIFile");
                throw new ApplicationException("Exception in WriteMOIFile: ", ex);
            }
        }

        private void CreateMozFromDbItem(string moiFileName, string systemDbId)
        {
            try
            {
                // The cast throws InvalidCastException unless procs is an FdbStoredProcWrapper,
                // and the catch below wraps it.
                if (FdbRequest.CreateCifXml(systemDbId, true, (FdbStoredProcWrapper)procs, out var doc) == Status.Success)
                {
                    // Adjust so that Opto Refs are Objkey Oids
                    CafFile.AdjustXmlForDownload(doc, string.Empty, CCTConfiguration.LMETestPath);

                    // Write MOI file
                    WriteMOIFile(doc, moiFileName);

                    // MOZ filename
                    var outputMozFile = Path.ChangeExtension(moiFileName, "moz");
                    var zipper = new GZipFile(outputMozFile);

                    var compressed = zipper.Compress(moiFileName);

                    // Delete the MOI file
                    File.Delete(moiFileName);

                    if (compressed == false)
                    {
                        Trace.WriteLine(TraceLevel.Error, "errorMsg", "ModuleExport", "CreateMozFromDbItem");
                        throw new ApplicationException("Error generating MOZ file from MOI file");
                    }
                }
                else
                {
                    var errMsg = $"Error generating XML for system {systemDbId}";
                    Trace.WriteLine(TraceLevel.Error, errMsg, "ModuleExport", "CreateMozFromDbItem");
                    throw new ApplicationException(errMsg);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, "ModuleExport", "CreateMozFromDbItem");
                throw new ApplicationException("Exception in CreateMozFromDbItem: ", ex);
            }
        }

        /// <summary>
        /// This method looks up the database item ref, searching for its parent item ref.
        /// This method uses defined parameters when executing the database query.
        /// The SQL stored procedure is spu_FDDGetGarvevexParentId.
        /// </summary>
        /// <param name="representationName">Either CLS (ie, merged app) or FQR (FEC)</param>
        /// <param name="itemId">Source item ref (as a string text)</param>
        /// <param name="parentItemId">Returned Parent item ref</param>
        /// <returns>True if the parent was found.</returns>
        private bool LookupParent(string representationName, string itemId, out Guid parentItemId)
        {
            // Stays Guid.Empty when the procedure throws a SqlException.
            parentItemId = Guid.Empty;

            int procReturnValue;
            string returnCodeMessage;
            try
            {
                procReturnValue = procs.FDBLookupParent(representationName, itemId, out returnCodeMessage, out parentItemId);
            }
            catch (SqlException se)
            {
                Trace.WriteLine(TraceLevel.Error, se, "ModuleExport", "LookupParent");
                return false;
            }

            // Any nonzero procedure return counts as not found, and the message is only traced.
            if (procReturnValue != 0)
            {
                var errmsg = $"LookupParent: SQL error returned from spu_GetGarvevexParentId: {returnCodeMessage}";
                Trace.WriteLine(TraceLevel.Error, errmsg, "ModuleExport", "LookupParent");
                return false;
            }

            return true;
        }

        /// <summary>
        /// This method lookups the name of an enum in the standards names table.
        /// This method uses defined parameters when executing the database query.
        /// The SQL stored proceudre is spu_FDDLookupStdNameFromEnum.
        /// </summary>
        /// <param name="enumSetId">Set Id of the enumuration secion.</param>
        /// <param name="enumMemberId">Member Id of the enumuration section.</param>
        /// <returns>The enum name, or "ERROR" on failure.</returns>
        private string LookupNameFromEnum(int enumSetId, int enumMemberId)
        {
            // Returns the literal "ERROR" on SQL exception or nonzero return, so the caller keeps
            // going with that name.
            string enumName;
            string returnCodemessage;
            int procReturnValue;
            try
            {
                procReturnValue =
                    procs.FDBLookupNameFromEnum(enumSetId, enumMemberId, out returnCodemessage, out enumName);
            }
            catch (SqlException se)
            {
                Trace.WriteLine(TraceLevel.Error, se, "ModuleExport", "LookupNameFromEnum");
                return "ERROR";
            }

            if (procReturnValue != 0)
            {
                var errmsg = $"LookupStdNameFromEnum failure on enum set id: {enumSetId} enum member id: {enumMemberId}: {returnCodemessage}";

                Trace.WriteLine(TraceLevel.Error, errmsg, "ModuleExport", "LookupNameFromEnum");
                return "ERROR";
            }

            return enumName;
        }

        /// <summary>
        /// This method looks up the Standards Table in the FDD database.
        /// This method uses defined parameters when executing the database query.
        /// The SQL stored procedure is spu_FDDFindItemByClass.
        /// </summary>
        /// <returns>String with the Standards Table Reference.</returns>
        private string FindStandardsTableItem()
        {
            var stdTableRef = string.Empty;
            try
            {
                // Anything other than exactly one class 585 item, or a SQL exception, gives an
                // empty ref. The archive fetch for an empty ref then decides the outcome.
                var refList = procs.FDBFindItemByClass(585, false);
                if (refList.Count == 1) { stdTableRef = refList[0]; }
            }
            catch (SqlException se)
            {
                var errmsg = $"ResolveStandardsTable: SQL exception looking up Standards Reference: {se}";
                Trace.WriteLine(TraceLevel.Error, errmsg, "ModuleExport", "FindStandardsTableItem");
            }
            return stdTableRef;
        }
    }
}
