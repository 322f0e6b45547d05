using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Writes up to four files beside the destination: the module XML, then FEC_&lt;name&gt;.tsv,
    /// FEC_&lt;name&gt;.xml and FEC_&lt;name&gt;.moz, all sharing the destination's base name. Each
    /// FDBGetArchive call fills an XmlDocument and returns 0 on success.
    /// </summary>
    internal class ModuleExport
    {
        private readonly IFdbStoredProcedures procs;

        private const string STANDARDS_TABLE_REF = "FEC1/Standards Table";
        private const string FEC_DEVICE_REF = "FEC1";
        private const string FEC_DEVICE_VERSION = "1.0";

        private const string StateTextAttr = "110";
        private const string UserModifiedAttr = "3373";
        private const string BacnetExposedAttr = "3807";
        private const string UserNameAttr = "2390";

        private const ushort StdNameAttrId = 3670;
        private const ushort AttrIdAttrId = 3365;
        private const ushort UserNameAttrId = 32527;
        private const ushort CctClassId = 575;
        private const ushort FecDeviceClassId = 778;
        private const ushort StandardsTableClassId = 585;

        internal ModuleExport(IFdbStoredProcedures procs)
        {
            this.procs = procs;
        }

        /// <summary>
        /// The module file is always written before the controller files are built, so a failure in
        /// ExportFEC leaves the module file on disk. Each step's exception is wrapped with its own
        /// message, and the original exception is kept as the inner exception.
        /// </summary>
        internal void Export(string fddItemRef, string destFilenameAndPath, bool cleanModule, string systemDbId)
        {
            // this routine throws exceptions when it encounters an error. In order to catch
            // exceptions generated here and generate error messages unique to each call
            // we have nested try-catch blocks for each call

            try
            {
                ExportModule(fddItemRef, destFilenameAndPath, cleanModule);
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, "ModuleExport", "Export");
                throw new ApplicationException("ExportModule Exception.", e);
            }

            try
            {
                ExportFEC(fddItemRef, destFilenameAndPath, systemDbId);
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, "ModuleExport", "ExportFEC");
                throw new ApplicationException("ExportFEC Exception.", e);
            }
        }

        private void ExportModule(string fddItemRef, string destFilenameAndPath, bool cleanModule)
        {
            Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Beginning module export.", "ModuleExport", "ExportModule");
            Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Item Guid: '" + fddItemRef + "'.", "ModuleExport", "ExportModule");

            XmlDocument doc = new XmlDocument();
            ushort returnCode = this.procs.FDBGetArchive(fddItemRef, doc);

            if(returnCode == 0)
            {
                ModifyModuleXML(doc);

                if(cleanModule)
                {
                    CleanExportedModule(doc);
                }

                FileInfo fileInfo = new FileInfo(destFilenameAndPath);
                if(fileInfo.Exists)
                {
                    // Clearing the read-only flag lets Save overwrite a file left read-only by an
                    // earlier export, so the write does not fail with an access error.
                    fileInfo.IsReadOnly = false;
                }
                doc.Save(destFilenameAndPath);
                Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Module export complete.", "ModuleExport", "ExportModule");
            }
            else
            {
                string errorMessage = "ExportModule export failed, error returned from FDBGetArchive: " + returnCode;
                throw new ApplicationException(errorMessage);
            }
        }

        private void ExportFEC(string fddItemRef, string destFilenameAndPath, string systemDbId)
        {
            Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Beginning FEC export.", "ModuleExport", "ExportFEC");
            Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Item Guid: '" + fddItemRef + "'.", "ModuleExport", "ExportFEC");

            Guid parentId;
            // "FQR" is the representation whose parent is looked up. That parent's archive, not
            // the item's own, becomes the controller document.
            if(!LookupParent("FQR", fddItemRef, out parentId))
            {
                string errorMessage = string.Format("ExportFEC LookupParent failed.");
                throw new ApplicationException(errorMessage);
            }

            Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Parent Item ID: '" + parentId.ToString().ToUpper() + "'", "ModuleExport", "ExportFEC");

            XmlDocument doc = new XmlDocument();
            ushort returnCode = this.procs.FDBGetArchive(System.Convert.ToString(parentId), doc);

            if(returnCode == 0)
            {
                const string nsPrefix = "m";
                var nsMgr = new XmlNamespaceManager(doc.NameTable);
                // This namespace must match the archive's root namespace, or the hardware-removal
                // queries match nothing.
                nsMgr.AddNamespace(nsPrefix, "http://solretra.com/GarvevexIII/2002/3/Core");

                RemoveHardwareFromFECXML(doc, nsPrefix, nsMgr);
                // The device prefix is stripped here so that ModifyFECXML can later add the
                // standard device ref in its place. Doing it in the other order would leave two
                // prefixes on each ref.
                RemoveDeviceFromFECXML(doc);

                string text_export_filename = Path.Combine(Path.GetDirectoryName(destFilenameAndPath), "FEC_" + Path.GetFileNameWithoutExtension(destFilenameAndPath)) + ".tsv";
                FileInfo text_fileInfo = new FileInfo(text_export_filename);
                if(text_fileInfo.Exists)
                {
                    text_fileInfo.IsReadOnly = false;
                }
                // The TSV is written before WrapWithControlSeq, so it lists only the archive's own
                // objects, not the added device and standards-table objects.
                WriteTSVFile(doc, text_export_filename);

                if(WrapWithControlSeq(doc))
                {
                    string xml_export_filename = Path.Combine(Path.GetDirectoryName(destFilenameAndPath), "FEC_" + Path.GetFileNameWithoutExtension(destFilenameAndPath)) + ".xml";
                    var xml_fileInfo = new FileInfo(xml_export_filename);
                    if(xml_fileInfo.Exists)
                    {
                        xml_fileInfo.IsReadOnly = false;
                    }
                    doc.Save(xml_export_filename);
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "FEC export complete.", "ModuleExport", "ExportFEC");

                    string moi_export_filename = Path.Combine(Path.GetDirectoryName(destFilenameAndPath), "FEC_" + Path.GetFileNameWithoutExtension(destFilenameAndPath)) + ".moi";
                    FileInfo moi_fileInfo = new FileInfo(moi_export_filename);
                    if(moi_fileInfo.Exists)
                    {
                        moi_fileInfo.IsReadOnly = false;
                    }
                    // CreateMozFromDbItem writes and then deletes this .moi path, leaving the .moz
                    // beside it. WriteMOIFile then writes the controller document to the same .moi
                    // path.
                    CreateMozFromDbItem(moi_export_filename, systemDbId);
                    WriteMOIFile(doc, moi_export_filename);
                }
                else
                {
                    throw new ApplicationException("ExportFEC export failed.");
                }
            }
            else
            {
                string errorMessage = string.Format("ExportFEC export failed, error returned from FDBGetArchive: " + returnCode);
                throw new ApplicationException(errorMessage);
            }
        }

        /// <summary>
        /// Returns the text before the first '.' in the ref of the first object. For example, a ref
        /// of "SITE.EQ1.SD1" gives "SITE". Any exception, including a ref with no '.', makes this
        /// return an empty string.
        /// </summary>
        private string GetLeadElementString(XmlDocument doc)
        {
            XmlNodeList objectClasses = null;
            XmlAttributeCollection attrs = null;
            try
            {
                var nsMgr = new XmlNamespaceManager(doc.NameTable);
                nsMgr.AddNamespace("jalberio", doc.ChildNodes[0].NamespaceURI);
                objectClasses = doc.SelectNodes("//jalberio:object", nsMgr);
                attrs = objectClasses[0].Attributes;

                string refString = attrs.GetNamedItem("ref").Value.ToString();
                int periodLoc = refString.IndexOf(".");
                string leadString = refString.Substring(0, periodLoc);

                return leadString;
            }
            catch(XmlException e)
            {
                string msg;
                msg = "GetLeadElementString XMLException: " + e;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, msg, "ModuleExport", "GetLeadElementString");
                if(objectClasses != null)
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Object Classes count: " + objectClasses.Count, "ModuleExport", "GetLeadElementString");
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Object Classes: " + objectClasses.ToString(), "ModuleExport", "GetLeadElementString");
                }
                if(attrs != null)
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Attribute Collection: " + attrs.ToString(), "ModuleExport", "GetLeadElementString");
                }
                return string.Empty;
            }
            catch(Exception e)
            {
                string msg;
                msg = "GetLeadElementString Exception: " + e;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, msg, "ModuleExport", "GetLeadElementString");
                return string.Empty;
            }
        }

        void ModifyModuleXML(XmlDocument doc)
        {
            // The XML contains references to fully qualified object names. The lead
            // portion of each reference is removed from the document.

            // Extract the lead string into a local variable
            string leadString = GetLeadElementString(doc);
            // The lead plus its trailing '.' is removed from the whole serialized XML wherever it
            // is not the tail of a longer name, text
            // content included, not just from ref attributes. An empty lead would turn the
            // replacement into removing every '.', which is why it is skipped.
            string toReplace = leadString + ".";
            if(leadString != string.Empty)
            {
                // Take the original document, convert it to text and then perform the
                // replacement operation
                string searchDoc = doc.OuterXml;
                string newDoc;

                newDoc = Regex.Replace(searchDoc, "(?<![\\w./-])" + Regex.Escape(toReplace), "");

                // Before reloading the document take a step to get rid of the old document.
                doc.RemoveAll();

                // Now load the document
                doc.LoadXml(newDoc);
            }
        }

        private string[] SplitReference(string theRef)
        {
            string[] splitRef = theRef.Split('.');

            return splitRef;
        }

        /// <summary>
        /// Joins the dictionary values for each ref segment with '.', skipping segments not yet
        /// seen. Because of that skip, the name can be shorter than the ref.
        /// </summary>
        private String BuildFullName(StringDictionary theDict, string[] splitRef)
        {
            string fullName = "";
            foreach(string objRef in splitRef)
            {
                if(theDict.ContainsKey(objRef))
                {
                    fullName += theDict[objRef] + ".";
                }
                else
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Warning - object with ref: " + objRef + " not found in string dictionary.", "ModuleExport", "BuildFullName");
                }
            }
            fullName = fullName.TrimEnd('.');
            return fullName;
        }

        /// <summary>
        /// Writes one line per object that has a resolved name: the dotted display name, a tab,
        /// then the original ref. Objects are taken in document order, so parents must come before
        /// children for their names to resolve.
        /// </summary>
        void WriteTSVFile(XmlDocument doc, string fname)
        {
            // First let's set up the things we're going to want to look at within the object
            String stateText = String.Format("descendant::jalberio:property[@id=\"{0}\"]", StdNameAttrId);
            String attrTxt = String.Format("descendant::jalberio:property[@id=\"{0}\"]", AttrIdAttrId);

            // Create the string dictionary that is going to contain the full names of objects that are configured as references
            StringDictionary myDict = new StringDictionary();

            // Define our output file stream writer
            StreamWriter writer = new StreamWriter(fname);

            // First we pick all the CCT objects out of the document
            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.ChildNodes[0].NamespaceURI);
            var objectClasses = doc.SelectNodes("//jalberio:object", nsMgr);

            // Now loop through all of them
            foreach(XmlNode objectClass in objectClasses)
            {
                string outAttrValue;
                int valRefEnumSetId = 0;
                int valRefEnumMemId = 0;

                // Grab the reference from the object
                string nodeRef = objectClass.Attributes.GetNamedItem("ref").Value.ToString();
                string classid = objectClass.Attributes.GetNamedItem("classid").Value.ToString();
                string[] splitRef = SplitReference(nodeRef);

                // Try and find an State Text attribute on the currect object
                XmlNodeList myNodes = objectClass.SelectNodes(stateText, nsMgr);

                // See if anything came back
                if(myNodes.Count != 0)
                {
                    // This assumes the layout property/data/enum. The element must have a "set"
                    // attribute and integer inner text, or Convert throws.
                    XmlNode theNode = myNodes[0].FirstChild.FirstChild; // Should be an enum value node

                    valRefEnumSetId = Convert.ToInt32(theNode.Attributes.GetNamedItem("set").Value);
                    valRefEnumMemId = Convert.ToInt32(theNode.InnerText);
                }

                // If we found a state text attribute and the value is greater than 0 then we
                // need to look up the attributes name from the enum.
                if((myNodes.Count != 0) && (valRefEnumMemId != 0))
                {
                    // The non-zero member id was found in the PR's state text attribute. Now we're going to call
                    // a helper function to use that member id to look up the attibute name that it is in use on
                    // the controller. That name may not be the standard name, so it's possible that we can't
                    // rely upon just the member id to drive any other lookups that we might want to do.
                    outAttrValue = LookupNameFromEnum(valRefEnumSetId, valRefEnumMemId);
                }
                else
                {
                    myNodes = objectClass.SelectNodes(attrTxt, nsMgr);

                    if(myNodes.Count != 0)
                    {
                        XmlNode theNode = myNodes[0].FirstChild.FirstChild; // Should be an enum value node

                        valRefEnumSetId = Convert.ToInt32(theNode.Attributes.GetNamedItem("set").Value);
                        valRefEnumMemId = Convert.ToInt32(theNode.InnerText);

                        // The non-zero member id was found in the PR's state text attribute. Now we're going to call
                        // a helper function to use that member id to look up the attibute name that it is in use on
                        // the controller. That name may not be the standard name, so it's possible that we can't
                        // rely upon just the member id to drive any other lookups that we might want to do.
                        outAttrValue = LookupNameFromEnum(valRefEnumSetId, valRefEnumMemId);
                    }
                    else if(classid == CctClassId.ToString())
                    {
                        // Objects of class CctClassId with neither property get the fixed name
                        // "cs".
                        outAttrValue = "cs";
                    }
                    else
                    {
                        Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, "Warning - object with ref: " + nodeRef + " has no std name or attr id attribute.", "ModuleExport", "WriteTSVFile");
                        continue;
                    }
                }

                // At this point we have the reference and the value has been resolved and either we have a
                // valid value or a collapsed attribute.
                // We can also insert the name into the string dictionary so that we can later build a string
                // looking like "SMT.Circ_1.OA_Temp"

                // First though we need to see if there already was an entry for the leaf peice of the reference
                // and if so we need to remove it so that we can add it back with the possibly new value.
                if(myDict.ContainsKey(splitRef[splitRef.Length - 1]))
                {
                    myDict.Remove(splitRef[splitRef.Length - 1]);
                }

                // Put the attribute's name into the dictionary
                myDict[splitRef[splitRef.Length - 1]] = outAttrValue;

                // Build the string to be written out
                string fullName;
                fullName = BuildFullName(myDict, splitRef);

                writer.WriteLine(fullName + "\t" + nodeRef);
            }

            // Flush the data and we're done
            writer.Flush();
            // The writer is not in a using block, so an exception inside the loop leaves the file
            // open and partly written.
            writer.Close();
        }

        /// <summary>
        /// Prefixes every object ref, and its first User Name value, with the device ref and a '/'.
        /// For example, with a device ref of "FEC1", "EQ 1/SD-1" becomes "FEC1/EQ 1/SD-1".
        /// </summary>
        void ModifyFECXML(XmlDocument doc, XmlNode deviceNode)
        {
            String sUserNameAttr = string.Format("descendant::jalberio:property[@id=\"{0}\"]", UserNameAttrId);

            // The device ref we are going to put into all the objects as 
            // their lead element
            XmlAttributeCollection attributes = deviceNode.Attributes;
            string targetLeadRef = attributes.GetNamedItem("ref").Value.ToString();

            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.ChildNodes[0].NamespaceURI);
            var objectClasses = doc.SelectNodes("//jalberio:object", nsMgr);
            foreach(XmlNode node in objectClasses)
            {
                // Grab the reference from the node
                attributes = node.Attributes;
                string currentRef = attributes.GetNamedItem("ref").Value.ToString();
                attributes.GetNamedItem("ref").Value = targetLeadRef + "/" + currentRef;

                // Try and find a User Name attribute on this node
                XmlNodeList userNameNodes = node.SelectNodes(sUserNameAttr, nsMgr);

                // If we found (we only expect 1) we have to edit the inner text of the node
                if(userNameNodes.Count != 0)
                {
                    XmlNode userNamenode = userNameNodes[0].FirstChild.FirstChild;
                    userNamenode.InnerText = targetLeadRef + "/" + userNamenode.InnerText;
                }
            }
        }

        void RemoveHardwareFromFECXML(XmlDocument doc, String nsPrefix, XmlNamespaceManager nsMgr)
        {
            CCTArchiveHardwareObjectHelper.RemoveControlPointAndSensorAttributeValues(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveNonMSTMasterHardwareObjects(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveAdvancedObjects(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveAlarmingDefinedAttribute(doc, nsPrefix, nsMgr);
            CCTArchiveHardwareObjectHelper.RemoveSelectionAttributeValues(doc, nsPrefix, nsMgr);
        }

        void RemoveDeviceFromFECXML(XmlDocument doc)
        {
            // Forces leadReference strings of all objects to not have the device ref in front of them
            // for example, changes ObjectRef: RX300/EQ 1/SD-1 to just EQ 1/SD-1 as leadReference
            // function forces it to be RX300/EQ 1/SD-1 and reference_sub-function1/sub-function 2 
            // contains all the function/subfunction equipment

            string sUserNameAttr = String.Format("descendant::jalberio:property[@id=\"{0}\"]", UserNameAttrId);

            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.ChildNodes[0].NamespaceURI);
            var objectClasses = doc.SelectNodes("//jalberio:object", nsMgr);
            foreach(XmlNode node in objectClasses)
            {
                // Grab the reference from the node
                XmlAttributeCollection attributes = node.Attributes;
                string currentRef = attributes.GetNamedItem("ref").Value.ToString();

                // IndexOf returns -1 when there is no '/', so refIndex becomes 0 and the ref is
                // kept whole. Otherwise only the first segment is dropped.
                int refIndex = currentRef.IndexOf('/') + 1;
                currentRef = currentRef.Substring(refIndex, currentRef.Length - refIndex);
                attributes.GetNamedItem("ref").Value = currentRef;

                // Try and find a User Name attribute on this node
                XmlNodeList userNameNodes = node.SelectNodes(sUserNameAttr, nsMgr);

                // If we found (we only expect 1) we have to edit the inner text of the node
                if(userNameNodes.Count != 0)
                {
                    XmlNode userNamenode = userNameNodes[0].FirstChild.FirstChild;
                    // The User Name is set to the shortened ref, replacing whatever user-edited
                    // text it held.
                    userNamenode.InnerText = currentRef;
                }
            }

            // Removes userModified customized standard names from PRs.
            XmlNodeList userModifiedNodes = doc.SelectNodes("/jalberio:objects/jalberio:object[@classid = '575']/jalberio:property[@id = '3894' or @id = '3926' or @id = '3927']",
                                                            nsMgr);
            foreach(XmlNode node in userModifiedNodes.Cast<XmlNode>().ToList())
            {
                node.ParentNode.RemoveChild(node);
            }
        }

        void ModifyStandardsXML(XmlDocument doc, XmlNode standardsNode)
        {
            var nsMgr = new XmlNamespaceManager(doc.NameTable);
            nsMgr.AddNamespace("jalberio", doc.ChildNodes[0].NamespaceURI);

            // First, let's handle the attribute that all of these object types have.
            // It is the reference.
            XmlAttributeCollection attributes = standardsNode.Attributes;
            // The ref is forced to STANDARDS_TABLE_REF whatever the table was called in the
            // database.
            attributes.GetNamedItem("ref").Value = STANDARDS_TABLE_REF;    // The naming of the Standards Table object MUST be constant

            // Now if this object has a User Name attribute value, it will need to be adjusted
            string xpath = "/jalberio:property[@id = '32527']";
            XmlNode node = standardsNode.SelectSingleNode(xpath, nsMgr);
            if(node != null)
            {
                xpath = "//jalberio:string";                                            // Grab the children
                XmlNode childNode = standardsNode.SelectSingleNode(xpath, nsMgr);
                if(childNode != null)
                {
                    childNode.InnerText = STANDARDS_TABLE_REF;    // The naming of the Standards Table object MUST be constant
                }
            }
        }

        void AddDeviceToStandards(XmlDocument document)
        {
            // document's namespace
            String nameSpace = document.DocumentElement.NamespaceURI;

            // <object>
            XmlElement object_elem = document.CreateElement("object", nameSpace);

            // first append all the attributes of the <object>
            XmlAttribute objectAttr = document.CreateAttribute("classid");
            objectAttr.Value = FecDeviceClassId.ToString();
            object_elem.Attributes.Append(objectAttr);
            objectAttr = document.CreateAttribute("classVersion");
            objectAttr.Value = FEC_DEVICE_VERSION;
            object_elem.Attributes.Append(objectAttr);
            objectAttr = document.CreateAttribute("ref");
            objectAttr.Value = FEC_DEVICE_REF;
            object_elem.Attributes.Append(objectAttr);

            // <property id="32527">
            XmlElement outerprop_elem = document.CreateElement("property", nameSpace);
            object_elem.AppendChild(outerprop_elem);
            objectAttr = document.CreateAttribute("id");
            objectAttr.Value = UserNameAttrId.ToString();
            outerprop_elem.Attributes.Append(objectAttr);

            // <data>
            XmlElement data_elem = document.CreateElement("data", nameSpace);
            outerprop_elem.AppendChild(data_elem);

            // <string>
            XmlElement string_elem = document.CreateElement("string", nameSpace);
            string_elem.InnerText = FEC_DEVICE_REF;
            data_elem.AppendChild(string_elem);

            // append to the standards table document
            document.DocumentElement.PrependChild(object_elem);
        }

        bool WrapWithControlSeq(XmlDocument doc)
        {
            // The archive begins with a Control Sequence node and we need
            // to add them into the xml XmlDocument above the open element.
            // The Device goes in there first followed by the FStdTbl. (The order is important.)
            try
            {
                // Both prepends put their node first, so the standards table is added before the
                // device. That order leaves the device first and the table second in the final
                // document.
                XmlNode rootNode = doc.DocumentElement;     // should be ControlSequence
                XmlDocument standardsDoc = new XmlDocument();

                // Find the Std Tbl item and get the ItemID
                string standardsGuid = FindStandardsTableItem();

                // Now we should have the Std Tbl item id. Let's download it
                ushort returnCode = this.procs.FDBGetArchive(standardsGuid, standardsDoc);

                // Make sure all went OK
                if(returnCode != 0)
                {
                    // This is also reached when FindStandardsTableItem returned an empty id
                    // because zero or several tables were found.
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "WrapWithControlSeq Standards Table Object not found.", "ModuleExport", "WrapWithControlSeq");
                    return false;
                }


                // Add the FEC1 device object to the Standards XmlDocument.
                AddDeviceToStandards(standardsDoc);

                // Need the namespace or Select() fails
                var nsMgr = new XmlNamespaceManager(standardsDoc.NameTable);
                nsMgr.AddNamespace("jalberio", standardsDoc.ChildNodes[0].NamespaceURI);
                var objects = standardsDoc.SelectNodes("//jalberio:object", nsMgr);  // set of objects

                // This relies on the standards archive holding the table as its only object before
                // the device was prepended. Any extra object would shift which node is taken here.
                XmlNode standardsNode = objects[1].Clone();     // FCSTDTBL is 2nd node

                XmlNode deviceNode = objects[0].Clone();        // Device is 1st node
                ModifyFECXML(doc, deviceNode);

                // The standards needs to be modified
                ModifyStandardsXML(doc, standardsNode);

                // Now we add in the new XmlNode objects to the new nodexml
                rootNode.PrependChild(doc.ImportNode(standardsNode, true));
                rootNode.PrependChild(doc.ImportNode(deviceNode, true));
            }
            catch(Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, "ModuleExport", "WrapWithControlSeq");
                return false;
            }
            return true;
        }

        /// <summary>
        /// A conversion status other than NoError is traced and thrown, so the caller does not
        /// continue with a bad .moi file.
        /// </summary>
        static void WriteMOIFile(XmlDocument doc, string fname)
        {
            try
            {
                string errorObjId;
                UInt16 errorAttrId;

                // Attempt the conversion
                Status ret = SolreTra.GarvevexIII.MoiConversions.MoiConversion.XmlToMoi(doc, fname, default(SolreTra.GarvevexIII.MoiConversions.MoiConversionType), out errorObjId, out errorAttrId);

                // Did it go as expected?
                Trace.WriteLine(System.Diagnostics.TraceLevel.Info, "Conversion to moi status: " + ret.ToString(), "ModuleExport", "WriteMOIFile");

                // No, well then we need to take a look at what the problem was
                if(ret != Status.NoError)
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Conversion to moi failed - errorAttr: " + errorAttrId.ToString() + " | errorObj: " + errorObjId.ToString(), "ModuleExport", "WriteMOIFile");
                    throw new ApplicationException("Conversion to moi failed: " + ret.ToString());
                }
            }
            catch(Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, "ModuleExport", "WriteMOIFile");
                throw new ApplicationException("Exception in WriteMOIFile: ", e);
            }
        }

        void CreateMozFromDbItem(string moiFileName, string systemDbId)
        {
            try
            {
                const bool FullObjectList = true;
                XmlDocument doc;

                // Now create the xml from the request
                var ret = FdbRequest.CreateCifXml(systemDbId, FullObjectList, (FdbStoredProcWrapper)this.procs, out doc);

                // OK
                if(ret == Status.NoError)
                {
                    // The moiFileName parameter passed into this function is a moi file name. We need a moz because
                    // that how the XmlToMoiHelper function works
                    Synchronization.Operation.CafFile.AdjustXmlForDownload(doc, string.Empty, CCTConfiguration.LMETestPath);

                    // First convert this xml to moi
                    WriteMOIFile(doc, moiFileName);

                    // Create the name of the moz
                    string mozPath = Path.ChangeExtension(moiFileName, "moz");

                    // Do the compression
                    Synchronization.Common.Compression.GZipFile gzipFile = new Synchronization.Common.Compression.GZipFile(mozPath);
                    bool isCompressed = gzipFile.Compress(moiFileName);
                    // The .moi file is deleted even when compression fails, so afterwards only the
                    // error remains.
                    File.Delete(moiFileName);	// Clean up the moi file so we don't try and manage two file names

                    // Did that go OK?
                    if(!isCompressed)
                    {
                        string errorMsg = "errorMsg";
                        Trace.WriteLine(System.Diagnostics.TraceLevel.Error, errorMsg, "ModuleExport", "CreateMozFromDbItem");
                        throw new ApplicationException("Error generating MOZ file from MOI file");
                    }
                    else
                    {
                        // Since we deleted the MOI file above we're done and out of here
                        return;
                    }
                }

                // Didn't work so let's add in an error message and throw an exception
                string errorMsg2 = "Error generating XML for system " + systemDbId;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, errorMsg2, "ModuleExport", "CreateMozFromDbItem");
                throw new ApplicationException(errorMsg2);
            }
            catch(Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, "ModuleExport", "CreateMozFromDbItem");
                // Exceptions thrown inside this try, including its own ApplicationExceptions, are
                // wrapped a second time here.
                throw new ApplicationException("Exception in CreateMozFromDbItem: ", e);
            }
        }

        void CleanExportedModule(XmlDocument xmlDoc)
        {
            var nsMgr = new XmlNamespaceManager(xmlDoc.NameTable);
            nsMgr.AddNamespace("m", "http://solretra.com/GarvevexIII/2002/3/Core");

            // These ids match the StateTextAttr, UserModifiedAttr, BacnetExposedAttr and
            // UserNameAttr constants. Only direct properties of objects under an objects element
            // are removed.
            string xpath = "//m:objects/m:object/m:property[@id='110'] | "
                         + "//m:objects/m:object/m:property[@id='3373'] | "
                         + "//m:objects/m:object/m:property[@id='3807'] | "
                         + "//m:objects/m:object/m:property[@id='2390']";

            XmlNodeList xmlNodes = xmlDoc.SelectNodes(xpath, nsMgr);

            if(xmlNodes != null && xmlNodes.Count > 0)
            {
                foreach(XmlNode xmlNode in xmlNodes)
                {
                    XmlNode parent = xmlNode.ParentNode;
                    if(parent != null)
                    {
                        parent.RemoveChild(xmlNode);
                    }
                }
            }
        }

        bool LookupParent(string representationName, string itemId, out Guid parentItemId)
        {
            parentItemId = Guid.Empty;
            int ret;
            string outErrMsg;
            try
            {
                // Only SqlException is turned into false; any other exception from the call
                // propagates to the caller.
                ret = this.procs.FDBLookupParent(representationName, itemId, out outErrMsg, out parentItemId);
            }
            catch(SqlException se)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, se, "ModuleExport", "LookupParent");
                return false;
            }
            if(ret != 0)
            {
                string errorMessage = "LookupParent: SQL error returned from spu_GetGarvevexParentId: " + outErrMsg;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, errorMessage, "ModuleExport", "LookupParent");
                return false;
            }
            return true;
        }

        String LookupNameFromEnum(int enumSetId, int enumMemberId)
        {
            string outName, outErrMsg;
            int functionReturnCode;

            try
            {
                functionReturnCode = this.procs.FDBLookupNameFromEnum(enumSetId, enumMemberId, out outErrMsg, out outName);
            }
            catch(SqlException se)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, se, "ModuleExport", "LookupNameFromEnum");
                // The literal "ERROR" becomes the object's name in the TSV output and in the
                // dictionary, instead of stopping the export.
                return "ERROR";
            }
            if(functionReturnCode != 0)
            {
                string errorMessage = "LookupStdNameFromEnum failure on enum set id: " + enumSetId.ToString()
                                    + " enum member id: " + enumMemberId.ToString()
                                    + ": " + outErrMsg;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, errorMessage, "ModuleExport", "LookupNameFromEnum");
                return "ERROR";
            }
            return outName;
        }

        String FindStandardsTableItem()
        {
            var findString = string.Empty;

            try
            {
                var objectIds = this.procs.FDBFindItemByClass(StandardsTableClassId, false);
                // Exactly one standards table must exist. Zero or several leave the result as an
                // empty string.
                if(objectIds.Count == 1)
                {
                    findString = objectIds[0];
                }
            }
            catch(SqlException se)
            {
                string errorMessage = "ResolveStandardsTable: SQL exception looking up Standards Reference: " + se;
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, errorMessage, "ModuleExport", "FindStandardsTableItem");
            }
            return findString;
        }
    }
}
