/*
 * Reads a zipped controller application file into XML, answers identity and network values of its
 * controller object, and turns it into an object file for a download. Every reader goes through
 * Object, which loads the document on first use, so the readers and ConvertToBinary may be called
 * in any order. All queries share the namespace manager that ReadCaf sets up. ConvertToBinary
 * edits the loaded document in place, merges a parameter file, writes archive.moi and a compressed
 * archive.moz beside it, and returns the moi path. The update values it writes are skipped when
 * they are null.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Operation
{
    /// <summary>The values a download changes in a CAF before it is turned into an object file.</summary>
    internal class CafUpdates
    {
        public bool? ControlSequenceEnabled { get; set; }
        public string ComputerName { get; set; }
        public bool? DhcpEnabled { get; set; }
        public string IPAddress { get; set; }
        public string IPMask { get; set; }
        public string IPRouterAddress { get; set; }
        public string DomainName { get; set; }
        public string DnsServerIpAddresses { get; set; }
        public bool? BbmdEnabled { get; set; }
        public string BbmdAddressList { get; set; }
        public uint? DeviceInstanceId { get; set; }
        public ushort? MacAddress { get; set; }
        public string DeviceName { get; set; }
        public string ModelName { get; set; }
        public ushort? FcbNetworkAddress { get; set; }
        public ushort? FcbBaudRate { get; set; }
        public ushort? SabNetworkAddress { get; set; }
        public ushort? SabBaudRate { get; set; }
    }

    /// <summary>
    /// A controller application file (zipped CAF XML): reads its identity values and makes the
    /// object file (MOI) that is downloaded to the controller.
    /// </summary>
    internal class CafFile
    {
        /// <summary>The controller object.</summary>
        internal const string RootObjectRef = "8-1";
        /// <summary>The FC bus object of the controller.</summary>
        internal const string FcBusObjectRef = "8-1/307_1";
        /// <summary>The network port object, where a controller has no FC bus object.</summary>
        internal const string FcNetworkPortObjectRef = "8-1/56_1";
        /// <summary>The sensor/actuator bus object; its devices sit below it.</summary>
        internal const string SaBusObjectRef = "8-1/196_1";

        /// <summary>
        /// These attribute numbers of the controller and bus objects serve both for reading values
        /// and for writing updates. ModelNameAttr, AcsVersionAttr and DmcsVersionAttr carry the
        /// same numbers as the session properties MODEL_NAME, ACS_VERSION and DMCS_VERSION.
        /// </summary>
        private const ClassAttr ModelNameAttr = (ClassAttr)70;
        private const ClassAttr ObjectIdentifierAttr = (ClassAttr)75;
        private const ClassAttr ControlLogicAttr = (ClassAttr)673;
        private const ClassAttr DeviceNameAttr = (ClassAttr)2390;
        private const ClassAttr MacAddressAttr = (ClassAttr)2858;
        private const ClassAttr AcsVersionAttr = (ClassAttr)4128;
        private const ClassAttr DmcsVersionAttr = (ClassAttr)4129;
        private const ClassAttr ControllerNumberAttr = (ClassAttr)6056;
        private const ClassAttr IpAddressAttr = (ClassAttr)1135;
        private const ClassAttr IpMaskAttr = (ClassAttr)1136;
        private const ClassAttr IpRouterAttr = (ClassAttr)1137;
        private const ClassAttr DhcpEnabledAttr = (ClassAttr)1138;

        private readonly string fileName;
        /// <summary>
        /// Valid only after ReadCaf, which sets it together with CafDocument. Every XPath query of
        /// this class needs it.
        /// </summary>
        private XmlNamespaceManager nsmgr;

        internal CafFile(string fileName)
        {
            this.fileName = fileName;
        }

        internal XmlDocument CafDocument { get; private set; }

        /// <summary>Loads (unzips) the CAF.</summary>
        internal void ReadCaf()
        {
            // With a null XmlResolver, the loader does not fetch external DTDs or entities.
            var doc = new XmlDocument { XmlResolver = null };
            CafFileUtilities.UnzipCaf(fileName, doc);
            CafDocument = doc;
            nsmgr = new XmlNamespaceManager(doc.NameTable);
            // Binds the prefix to whatever namespace the root element uses, so the "jalberio:"
            // queries match any namespace the file declares.
            nsmgr.AddNamespace("jalberio", doc.DocumentElement.NamespaceURI);
        }

        private XmlNode Object(string reference)
        {
            // The first query loads the file, so callers need not call ReadCaf themselves.
            if (CafDocument == null)
                ReadCaf();
            return CafDocument.DocumentElement.SelectSingleNode(CafXPathUtility.FormatObjectQuery(reference), nsmgr);
        }

        private string Root(ClassAttr attr)
        {
            XmlNode root = Object(RootObjectRef);
            // A missing controller object gives null rather than an exception.
            return root == null ? null : CafDocumentUtil.GetPropertyValue<string>(root, attr, nsmgr);
        }

        private XmlNode BusObject
        {
            // A controller without an FC bus object carries its MAC address on the network port
            // object, which is tried second. If both are missing, the result is null.
            get { return Object(FcBusObjectRef) ?? Object(FcNetworkPortObjectRef); }
        }

        internal string ProductCode { get { return Root(ModelNameAttr); } }
        internal string AcsVersion { get { return Root(AcsVersionAttr); } }
        internal string DmcsVersion { get { return Root(DmcsVersionAttr); } }
        internal string ControllerNumber { get { return Root(ControllerNumberAttr); } }
        internal string IpAddress { get { return AddressText(IpAddressAttr); } }
        internal string IpMask { get { return AddressText(IpMaskAttr); } }
        internal string IpRouter { get { return AddressText(IpRouterAttr); } }
        /// <summary>
        /// Any value other than "true", in any case, counts as disabled, and so does a missing
        /// value.
        /// </summary>
        internal bool DhcpEnabled { get { return string.Equals(Root(DhcpEnabledAttr), "true", StringComparison.OrdinalIgnoreCase); } }

        /// <summary>The instance number of the controller's object identifier.</summary>
        internal string Instance
        {
            get
            {
                string id = Root(ObjectIdentifierAttr);
                // Takes the text after the last ':', '_' or '.'. For example, "dev_1234" gives
                // "1234" and "dev:77" gives "77". With no separator, LastIndexOfAny returns -1, so
                // the whole text is returned.
                return id == null ? null : id.Substring(id.LastIndexOfAny(new[] { ':', '_', '.' }) + 1);
            }
        }

        /// <summary>
        /// Read from the FC bus object, or else the network port object. The result is null when
        /// neither object exists.
        /// </summary>
        internal string MacAddress
        {
            get
            {
                XmlNode bus = BusObject;
                return bus == null ? null : CafDocumentUtil.GetPropertyValue<string>(bus, MacAddressAttr, nsmgr);
            }
        }

        /// <summary>"true" or "false": whether the control logic runs.</summary>
        internal string GetControlLogicEnabled()
        {
            // Only an explicit "false", in any case, turns the logic off. A missing or any other
            // value answers "true".
            return string.Equals(Root(ControlLogicAttr), "false", StringComparison.OrdinalIgnoreCase) ? "false" : "true";
        }

        private string AddressText(ClassAttr attr)
        {
            XmlNode root = Object(RootObjectRef);
            XmlNode property = root?.SelectSingleNode(CafXPathUtility.FormatPropertyQuery(attr), nsmgr);
            if (property == null)
                return null;
            XmlNodeList bytes = property.SelectNodes(".//jalberio:unsignedByte", nsmgr);
            var parts = new string[bytes.Count];
            for (int i = 0; i < bytes.Count; i++)
                parts[i] = bytes[i].InnerText;
            return string.Join(".", parts);
        }

        /// <summary>
        /// Applies the updates and the parameter file, and writes the object file into the
        /// directory; answers its path.
        /// </summary>
        internal string ConvertToBinary(CafUpdates updates, string parameterFile, string directory)
        {
            // Loads the document if no reader has done so yet, so the updates apply to the same
            // XML the readers saw.
            if (CafDocument == null)
                ReadCaf();
            XmlNode root = Object(RootObjectRef);
            // Without a controller object or without updates, the document is converted as it
            // stands, apart from the parameter file.
            if (root != null && updates != null)
            {
                SetValue(root, DeviceNameAttr, updates.DeviceName);
                SetValue(root, ModelNameAttr, updates.ModelName);
                // Text maps a null flag to null, which makes SetValue leave the property
                // unchanged.
                SetValue(root, DhcpEnabledAttr, Text(updates.DhcpEnabled));
                SetValue(root, ControlLogicAttr, Text(updates.ControlSequenceEnabled));
                // The MAC address goes to the bus object, not the controller object. A null MAC
                // gives a null string and is skipped.
                SetValue(BusObject, MacAddressAttr, updates.MacAddress?.ToString(CultureInfo.InvariantCulture));
            }
            // The parameter file is applied after the updates, to the already edited document.
            // ConvertToBinary passes no test path, so no copy of the document is saved.
            AdjustXmlForDownload(CafDocument, parameterFile, null);
            // The output name is fixed, so only the caller's choice of directory distinguishes one
            // conversion's file from another's.
            string moiFile = Path.Combine(directory, "archive.moi");
            string errorObj;
            ushort errorAttr;
            Status status = CafFileUtilities.XmlToMoi(CafDocument, moiFile, default(MoiConversionType), out errorObj, out errorAttr);
            // Any status other than Succeeded becomes an exception that names the status, and the
            // object and attribute where the conversion stopped.
            if (status != Status.Succeeded)
                throw new ApplicationException(string.Format(CultureInfo.InvariantCulture, "The object file could not be made: {0} at {1}, attribute {2}", status, errorObj, errorAttr));
            // Beside it archive.moz, the compressed form a download sends (and PopulateMapDownloadData keeps).
            new Common.Compression.GZipFile(Path.ChangeExtension(moiFile, "moz")).Compress(moiFile);
            return moiFile;
        }

        private static string Text(bool? value)
        {
            return value.HasValue ? (value.Value ? "true" : "false") : null;
        }

        private void SetValue(XmlNode obj, ClassAttr attr, string value)
        {
            // A null value or a null object skips the edit, and so does a property that is not
            // found.
            XmlNode property = value == null ? null : obj?.SelectSingleNode(CafXPathUtility.FormatPropertyQuery(attr), nsmgr);
            // The value sits in the last child of the property's last child. Only that node's text
            // is replaced, and the element structure stays as it was.
            if (property != null && property.LastChild != null)
                property.LastChild.LastChild.InnerText = value;
        }

        /// <summary>
        /// Prepares CAF XML for the object file: takes in the parameter file's values and, with a
        /// test path given, keeps a copy of the result there.
        /// </summary>
        internal static void AdjustXmlForDownload(XmlDocument doc, string parameterFile, string testPath)
        {
            // Without a parameter file, nothing is merged.
            if (!string.IsNullOrEmpty(parameterFile))
            {
                var manager = new XmlNamespaceManager(doc.NameTable);
                // This static method cannot reach the instance's manager, so it builds its own
                // with the same prefix binding.
                manager.AddNamespace("jalberio", doc.DocumentElement.NamespaceURI);
                CafDocumentUtil.ReplaceWithParameters(doc, manager, parameterFile);
            }
            // When a test path is given, the prepared document is saved there as download.xml, and
            // any earlier file of that name is overwritten.
            if (!string.IsNullOrEmpty(testPath))
                doc.Save(Path.Combine(testPath, "download.xml"));
        }
    }
}
