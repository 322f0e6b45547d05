namespace SolreTra.Garvevex.GenericArchiving
{
    using SolreTra.Garvevex.Logging;
    using SolreTra.GarvevexIII;
    using SolreTra.GarvevexIII.Constants;
    using SolreTra.GarvevexIII.CoreXmlDatatypes;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Helpers built on top of and around on Garvevex' IGenericItem dataspace.
    /// Retains a storage model and naming format for creating items in the storage graph.
    /// </summary>
    internal static class GenericItemHelpers<T> where T : class, ICreationEx, IMonitoringAndCommandingCore, IFileRepositoryEx
    {
        /// <summary>
        /// Graphically, the root storage node will be as close to the local device host as possible.
        /// </summary>
        internal const string GenericArchiveNodeReference = "$GenericArchive";

        /// <summary>
        /// Under a parent storage node, the correlator/container node will name this.
        /// </summary>
        internal const string IndexNodeReference = "$Index";

        /// <summary>
        /// Nodes that represent files, paths, blank, or index will always use this class id.
        /// </summary>
        internal const ClassId InternalResourceClassId = ClassId.InternalResource;

        /// <summary>
        /// Some directories do not contain files directly only pseudo folders.  We add this to the directory to mark
        /// it as a real node that can hold a file.
        /// </summary>
        internal const string EmptyFileContents = ":EMPTY:";

        /// <summary>
        /// When combining an array that splits internally on a character that may also be contained in a filename (period),
        /// we replace the piece in the actual filename with this token.  Assumes {DOT} won't be used in an actual needed file path.
        /// </summary>
        private const string DotToken = "{DOT}";

        /// <summary>
        /// The token used separately (assumes it is not used in filenames) to indicate contents of an index file list change.
        /// </summary>
        private const string IndexFileSeparator = "|";

        /// <summary>
        /// Boolean Flags to use for the GenericItem API.
        /// </summary>
        private const ushort CreateOptions_Upload = 0x0001;

        /// <summary>
        /// Boolean Flags to use for the GenericItem API.
        /// </summary>
        private const ushort ValueState_Base = 0x0001;

        /// <summary>
        /// Determines the storage root node reference under the local device.
        /// </summary>
        /// <param name="genericItem">Interface into the GenericItem API.</param>
        /// <returns></returns>
        internal static SolreTra.GarvevexIII.FullyQualifiedReference DetermineStorageRoot(T genericItem)
        {
            var localDevice = genericItem.GetLocalDeviceReference();
            // The root always sits directly under the local device, addressed by its site and
            // device host names.
            return new SolreTra.GarvevexIII.FullyQualifiedReference(localDevice.SiteServerHostName, localDevice.DeviceHostname, GenericArchiveNodeReference);
        }

        /// <summary>
        /// Ensure that a storage node can work with the Zip read/write API.
        /// </summary>
        /// <param name="genericItem">Interface into the GenericItem API.</param>
        /// <param name="storageRoot">Where the storage node is to be.</param>
        /// <returns></returns>
        internal static int EnsureStorageRoot(T genericItem, SolreTra.GarvevexIII.FullyQualifiedReference storageRoot)
        {
            // If the root already exists with the expected class, the method returns 0 and does
            // nothing else.
            if (CheckGarvevexObjectExists(genericItem, storageRoot, ClassId.InternalResource))
            {
                return 0;
            }

            System.Xml.XmlNode node = BuildXmlForCreateItem(storageRoot, GenericArchiveNodeReference, GenericArchiveNodeReference, ClassId.InternalResource, -1);
            string returnedOtherItem;
            int returnedOtherItemPort;
            int returnedOtherItemDevNetAddress;
            // Both creation and the blank-file write must succeed; the root is only usable as a
            // folder once it holds the blank file.
            int state = genericItem.CreateObjectWithCreateOptions(node, out returnedOtherItem, out returnedOtherItemPort, out returnedOtherItemDevNetAddress, CreateOptions_Upload);
            if (state == (int)GenericItemStatus.Good)
            {
                state = CreateBlankFileForPseudoFolderObject(genericItem, storageRoot);
            }

            return state;
        }


        /// <summary>
        /// Ensure storage for pseudo folders.  We should only ever call this for directories that can contain child files.
        /// In the graph, create a node that represents a directory with no informational contents of its own.
        /// </summary>
        /// <param name="genericItem">Interface into the GenericItem API.</param>
        /// <param name="parentReference">The local FQR where all the pseudo folders will live.</param>
        /// <param name="pseudoFolderName">The name of the child folder.  Does not have to be the full path.  Method will replace dots with tokens.</param>
        /// <param name="logger">Injected.</param>
        /// <returns></returns>
        internal static int EnsurePseudoFolderInDatabase(T genericItem, string parentReference, string pseudoFolderName, ILog logger = null)
        {
            logger = logger ?? new DummyLog();
            logger.Error("EnsurePseudoFolderInDatabase: Start");

            if (string.IsNullOrEmpty(parentReference) || string.IsNullOrEmpty(pseudoFolderName))
            {
                return (int)GenericItemStatus.CallFailedInvalidParameter;
            }

            if (!CheckGarvevexObjectExists(genericItem, parentReference, ClassId.InternalResource))
            {
                return (int)GenericItemStatus.StorageLocationNotFound;
            }

            // Dots are tokenised because "." separates the parts of a reference. For example,
            // "a.zip" becomes "a{DOT}zip".
            string pseudoFolderReferenceName = ConvertFileSystemPathToGarvevexReference(pseudoFolderName);

            // do not use the token helper because the storageRoot should already be in cleaned format with hard/hostname.
            string pseudoFolderPath = parentReference + "." + pseudoFolderReferenceName;

            if (CheckGarvevexObjectExists(genericItem, pseudoFolderPath, ClassId.InternalResource))
            {
                logger.Error("EnsurePseudoFolderInDatabase: Pseudo folder already exists.  Exit happily.");
                // An existing folder counts as success, so this method can be called repeatedly
                // without error.
                return (int)GenericItemStatus.Good;
            }
            logger.Error("Pseudo folder does not exist.  Create it.");
            // The display name and the file name keep the raw name with dots; only the reference
            // is tokenised.
            System.Xml.XmlNode node = BuildXmlForCreateItem(pseudoFolderPath, pseudoFolderReferenceName, pseudoFolderName, ClassId.InternalResource, -1);
            string returnedOtherItem;
            int returnedOtherItemPort;
            int returnedOtherItemDevNetAddress;
            int status = genericItem.CreateObjectWithCreateOptions(node, out returnedOtherItem, out returnedOtherItemPort, out returnedOtherItemDevNetAddress, CreateOptions_Upload);
            if (status == (int)GenericItemStatus.Good)
            {
                logger.Error("EnsurePseudoFolderInDatabase: CreateObjectWithCreateOptions OK");
                var createFileResult = CreateBlankFileForPseudoFolderObject(genericItem, pseudoFolderPath);
                logger.Error("EnsurePseudoFolderInDatabase: createFileResult " + createFileResult.ToString());
                return createFileResult;
            }

            logger.Error("EnsurePseudoFolderInDatabase: CreateObjectWithCreateOptions BAD");
            return status;
        }

        /// <summary>
        /// Pack a file in a zipper (sending to the XMA over the GenericItem API)
        /// </summary>
        /// <param name="genericItem"></param>
        /// <param name="parentReference"></param>
        /// <param name="fileName"></param>
        /// <param name="stringSerializedContents"></param>
        /// <param name="logger"></param>
        /// <returns></returns>
        internal static CreateItemStatus CreateItemInDatabase (T genericItem, string parentReference, string fileName, string stringSerializedContents, ILog logger = null)
        {
            logger = logger ?? new DummyLog();
            logger.Error("CreateItemInDatabase: Start");

            if (string.IsNullOrEmpty(parentReference) || string.IsNullOrEmpty(fileName))
            {
                return CreateItemStatus.InvalidStorageConfiguration;
            }

            if (!CheckGarvevexObjectExists(genericItem, parentReference, ClassId.InternalResource))
            {
                return CreateItemStatus.InvalidStorageConfiguration;
            }

            string fileReferenceName = ConvertFileSystemPathToGarvevexReference(fileName);

            // do not use the token helper because the storageRoot should already be in cleaned format with hard/hostname.
            string objectPath = parentReference + "." + fileReferenceName;

            // This is recorded before creation so that cleanup after a failure deletes only an
            // object this call created.
            bool objectAlreadyExists = CheckGarvevexObjectExists(genericItem, objectPath, ClassId.InternalResource);
            if (!objectAlreadyExists)
            {
                logger.Error("CreateItemInDatabase: File object does not exist.  Create it.");
                // need to create the target file object
                System.Xml.XmlNode node = BuildXmlForCreateItem(objectPath, fileReferenceName, fileName, ClassId.InternalResource, -1);
                string returnedOtherItem;
                int returnedOtherItemPort;
                int returnedOtherItemDevNetAddress;
                GenericItemStatus itemCreateStatus = (GenericItemStatus)genericItem.CreateObjectWithCreateOptions(node, out returnedOtherItem, out returnedOtherItemPort, out returnedOtherItemDevNetAddress, CreateOptions_Upload);
                if (itemCreateStatus != GenericItemStatus.Good)
                {
                    return CreateItemStatus.CouldNotCreateObject;
                }
                logger.Error("CreateItemInDatabase: File object created.  Update contents now.");
            }
            else
            {
                logger.Error("CreateItemInDatabase: File object already exists.  Update contents only.");
            }

            try
            {
                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                doc.LoadXml("<file></file>");
                // InnerText escapes the serialized contents, so any characters in the payload
                // cannot break the XML wrapper.
                doc.FirstChild.InnerText = stringSerializedContents;
                ushort writeStatus = genericItem.WriteFileXmlWithCreateOptions(objectPath, (int)PropertyId.ZipFileContents, doc.DocumentElement, CreateOptions_Upload);
                logger.Error("CreateItemInDatabase: writeStatus " + writeStatus.ToString());
                return writeStatus == (int)GenericItemStatus.Good ? CreateItemStatus.Success : CreateItemStatus.CouldNotAddFileContents;
            }
            catch (Exception ex)
            {
                logger.Error("CreateItemInDatabase: Error adding file contents.", ex);
                try
                {
                    // do not delete the object if it was already existing before the attempt to write its file...
                    if (!objectAlreadyExists)
                    {
                        ((SolreTra.GarvevexIII.ICreation)genericItem).DeleteObject(objectPath);
                    }

                    return CreateItemStatus.CouldNotAddFileContents;
                }
                catch (Exception)
                {
                    // This status means the created object may remain without contents.
                    return CreateItemStatus.CouldNotCleanupAfterFailureToAddFileContents;
                }
            }
        }

        internal static string GetItemFromDatabase(T genericItem, string itemReference)
        {
            if (string.IsNullOrEmpty(itemReference))
            {
                return String.Empty;
            }

            System.Xml.XmlNode fileContents = genericItem.ReadFileXmlWithZipOption(itemReference, (int)PropertyId.ZipFileContents, false);
            // A null result, an empty node or an element named "error" all give the
            // EmptyFileContents marker rather than an exception.
            if (null != fileContents && null != fileContents.FirstChild && !fileContents.Name.Equals("error", StringComparison.InvariantCultureIgnoreCase))
            {
                return fileContents.FirstChild.InnerText;
            }

            return EmptyFileContents;
        }

        /// <summary>
        /// A blank file means the item does not have anything specifically written into it.
        /// Used to model a pseudo folder node that is strictly a convention for parent groupings.
        /// </summary>
        /// <param name="genericItem"></param>
        /// <param name="itemReference"></param>
        private static int CreateBlankFileForPseudoFolderObject(T genericItem, string itemReference)
        {
            // An empty reference is allowed through here; only null is rejected.
            if (null == genericItem || null == itemReference)
            {
                return (int)GenericItemStatus.CallFailedInvalidParameter;
            }

            try
            {
                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                doc.LoadXml("<file></file>");
                doc.FirstChild.InnerText = string.Empty;
                return genericItem.WriteFileXmlWithCreateOptions(itemReference, (int)PropertyId.ZipFileContents, doc.DocumentElement, CreateOptions_Upload);
            }
            catch (Exception)
            {
                return (int)GenericItemStatus.CallFailedInvalidParameter;
            }
        }

        private static int CreateBlankFileForPseudoFolderObject(T genericItem, FullyQualifiedReference fqr)
        {
            if (null == genericItem || fqr == null)
            {
                return (int)GenericItemStatus.CallFailedInvalidParameter;
            }

            return CreateBlankFileForPseudoFolderObject(genericItem, fqr.ToString());
        }


        /// <summary>
        /// Handles formatting a request to create an arbitrary item in the graph.  XML just needs a wrapper around a native Garvevex object.
        /// Must be named specifically.
        /// </summary>
        /// <param name="itemReference">format reference that will be created in the database.</param>
        /// <param name="name">may be a "nice" name for display.  will be charmap/length checked by server.</param>
        /// <param name="filename">when given, the file name that is set on the file contents property.</param>
        /// <param name="classId">see Garvevex CoreClassIds</param>
        /// <param name="category">see Garvevex CoreAttributes</param>
        /// <returns></returns>
        internal static System.Xml.XmlNode BuildXmlForCreateItem(string itemReference, string name, string filename, ClassId classId, int category = -1)
        {
            if (string.IsNullOrEmpty(itemReference))
            {
                return null;
            }
            FullyQualifiedReference fqr;
            // An unparsable reference gives null rather than throwing, and callers pass that null
            // node straight into creation.
            if (FullyQualifiedReference.TryParse(itemReference, out fqr) == false)
            {
                return null;
            }

            if (string.IsNullOrEmpty(name))
            {
                // With no name supplied, the last fragment of the reference is used as the display
                // name.
                name = fqr.LastItemFragment;
            }

            List<object> properties = new List<object>();
            properties.Add(property.FromString(ClassAttr.ObjectReferenceInDevice, itemReference));
            properties.Add(property.FromString(ClassAttr.Name, name));
            if (category > 0)
            {
                // The category property is added only for positive values, so the default -1
                // leaves it out.
                properties.Add(property.FromEnum(ClassAttr.Category, (uint)XmlEnum.Types.ObjectCategory, (ushort)category));
            }
            SolreTra.GarvevexIII.CoreXmlDatatypes.objects objects = new SolreTra.GarvevexIII.CoreXmlDatatypes.objects(1);
            SolreTra.GarvevexIII.CoreXmlDatatypes.@object o = new SolreTra.GarvevexIII.CoreXmlDatatypes.@object(itemReference, properties.ToArray(), classId, null);
            objects[0] = o;
            System.Xml.XmlNode nodex =XmlCereal.SerializeToXmlNode(objects);

            if (!string.IsNullOrEmpty(filename))
            {
                // Adding a filename to the file property makes the server know that the extracted payload string needs to be generated 
                // as a true file and injected into the database instead of just having the bytes ruin the file system.
                string xml = "<property id=\"" + ((int)PropertyId.ZipFileContents).ToString() + "\"><data><struct><structElement><string>" + System.Security.SecurityElement.Escape(filename) + "</string></structElement><structElement><boolean>false</boolean></structElement><structElement><boolean>false</boolean></structElement><structElement><listof><struct><structElement><string/></structElement><structElement><listof /></structElement></struct></listof></structElement></struct></data></property>";

                System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                doc.LoadXml(nodex.OuterXml);
                System.Xml.XmlDocumentFragment docFrag = doc.CreateDocumentFragment();
                docFrag.InnerXml = xml;
                // The property is appended to the first child of the serialized root, which is the
                // single object written above.
                doc.DocumentElement.FirstChild.AppendChild(docFrag);

                nodex = doc.DocumentElement;
            }

            return nodex;
        }

        internal static System.Xml.XmlNode BuildXmlForCreateItem(FullyQualifiedReference fqr, string name, string filename, ClassId classId, int category = -1)
        {
            if (null == fqr)
            {
                return null;
            }
            return BuildXmlForCreateItem(fqr.ToString(), name, filename, classId, category);
        }


        internal static bool CheckGarvevexObjectExists(T genericItem, string fqr, ClassId? expectedClassId = null)
        {
            if (null == genericItem || string.IsNullOrEmpty(fqr))
            {
                return false;
            }

            XmlEnum theClassId;
            // A failed read counts as not existing, so a lookup error cannot be told apart from an
            // absent object.
            if (genericItem.TryReadPropertyAsType(fqr, ClassAttr.ClassId, out theClassId) == true && null != theClassId)
            {
                if (!expectedClassId.HasValue)
                {
                    return true; // regardless of type
                }

                // The object must exist and have the expected class; an object of another class
                // with the same reference gives false.
                return theClassId.Value == (int)expectedClassId.Value;
            }
            return false;
        }

        internal static bool CheckGarvevexObjectExists(T genericItem, FullyQualifiedReference fqr, ClassId? expectedClassId = null)
        {
            if (null == genericItem || null == fqr)
            {
                return false;
            }
            return CheckGarvevexObjectExists(genericItem, fqr.ToString(), expectedClassId);
        }


        /// <summary>
        /// Clean a folder name to put on the file system graph.  We need something to represent a container of items/file name in the objectReference path system.
        /// Don't use the delimiter (.) in the path.  For unit testing only, this is accessible.
        /// Genericized in this namespace for testing purposes.
        /// </summary>
        internal static string ConvertFileSystemPathToGarvevexReference(string fileSystemPathPart)
        {
            // A null argument throws here. A name that already contains "{DOT}" does not
            // round-trip, since the reverse turns it into ".".
            return fileSystemPathPart.Replace(".", DotToken);
        }

        /// <summary>
        /// Undo the formatting for what a caller expects.
        /// </summary>
        /// <param name="referencePart"></param>
        /// <returns></returns>
        internal static string ConvertGarvevexReferenceToFileSystemPath(string referencePart)
        {
            return referencePart.Replace(DotToken, ".");
        }

        internal static string SerializeIndexFile(List<string> indexedFiles)
        {
            if (null == indexedFiles || indexedFiles.Count <= 0)
            {
                return string.Empty;
            }
            // A file name that contains "|" splits into several entries when the index is read
            // back.
            return String.Join(IndexFileSeparator, indexedFiles.ToArray());
        }

        internal static List<string> DeserializeIndexFile(string serializedIndexFile)
        {
            if (string.IsNullOrEmpty(serializedIndexFile))
            {
                // An empty index gives an empty list, matching SerializeIndexFile, which writes
                // empty or null lists as an empty string.
                return new List<string>();
            }

            // StringSplitOptions.None keeps empty entries, so a list that held an empty string
            // survives the round trip.
            return new List<string>(serializedIndexFile.Split(new string[] { IndexFileSeparator }, StringSplitOptions.None));
        }

        /// <summary>
        /// Hard reference an object with another item.  Create a "visual" attachment that renders in the naviation tree to this "container"...
        /// Generates the parent/view/GroupSubgroupofProperty array for Config Tool's linking and setter.
        /// Direct insertion of single array member (objref) only now.
        /// </summary>
        private static System.Xml.XmlNode BuildXmlToAssociateGraphicReferencesWithObject(string objectReference, string graphicReference)
        {
            string desc = "";
            FullyQualifiedReference graphicFQR;
            if (FullyQualifiedReference.TryParse(graphicReference, out graphicFQR) == true)
            {
                desc = graphicFQR.LastItemFragment;
            }

            // The references are concatenated without escaping, so they must not contain XML
            // special characters.
            string attachGraphicRef = "<objects xmlns=\"http://solretra.com/GarvevexIII/2002/3/Core\"><object ref=\"" + objectReference + "\"><view id=\"27\">    <group id=\"1\">        <subgroup id=\"2\">            <property c=\"true\" id=\"32581\" n=\"true\" status=\"0\" w=\"true\">                <data>                    <listof>                        <objref xmlns:ns1=\"http://www.w3.org/2001/XMLSchema-instance\" itemName=\"" + desc + "\">" + graphicReference + "</objref>                    </listof>                </data>            </property>        </subgroup>    </group></view></object></objects>";

            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(attachGraphicRef);
            return doc.DocumentElement; // this object.
        }
    }
}
