/*
 * Declares two parallel contracts for the tool API. The .NET one returns XmlDocument results, and
 * the COM-visible one returns most results as strings and adds Disconnect, UpgradeArchive and
 * certificate operations. The Guid attributes fix each interface's COM identity, and member order
 * defines the COM-visible interface's layout, so existing COM clients depend on both staying
 * unchanged. Parameter types differ between the two for the same operation, for example numeric
 * ids against strings.
 */
using SolreTra.GarvevexIII.Sct.Security;
using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Xml;

namespace SolreTra.ToolInterface
{
    /// <summary>
    /// .Net C# tool interface class.
    /// </summary>
    [Guid("9A24C9C8-2575-4FFE-B11F-52D75A6D63DF")]
    [ComVisible(false)]
    public interface ISctApiInterface
    {
        /// <summary>
        /// Returns an SctApi object, while the COM Connect reports only success as a bool.
        /// </summary>
        SctApi Connect(string userName, string password, Int32 timeout);

        XmlDocument RetrieveArchiveNames();

        string GetSCTVersion();

        XmlDocument GetAllItemsTree(string archive, string reference, int depth, bool returnExtensions);

        XmlDocument GetSpacesTree(string archive, string reference, int depth, bool returnExtensions);

        XmlDocument GetEquipmentTree(string archive, string reference, int depth, bool returnExtensions);

        /// <summary>
        /// Properties are numeric ids here, while the COM ReadObject takes them as a string array
        /// passed by ref.
        /// </summary>
        XmlDocument ReadObject(string archive, string reference, UInt16[] properties);

        XmlDocument ReadObjects(string archive, string reference);

        string GetEnumString(Int32 setId, Int32 enumId);

        XmlDocument GetEnumSet(Int32 setId);

        XmlDocument GetResourcesList(string archive, string reference);

        /// <summary>
        /// attributeId is a UInt16 here and a string in the COM version.
        /// </summary>
        XmlDocument ReadFile(string archive, string reference, UInt16 attributeId);

        XmlDocument WriteFile(string archive, string reference, UInt16 attributeId, string file);

        XmlDocument CreateObjects(string archive, XmlDocument doc);

        XmlDocument ImpCreateObjects(string archive, string reference, XmlDocument doc);

        XmlDocument ModifyObjects(string archive, XmlDocument doc);

        /// <summary>
        /// Returns ushort here, while the COM DeleteObjects returns int.
        /// </summary>
        ushort DeleteObjects(string archive, string reference);

        XmlDocument GetConfigView(string archive, string reference, int classid);

        XmlDocument GetExtensionViews(string archive, string reference, int classid);

        XmlDocument GetChildrenClasses(string archive, string reference, int classid);

        XmlDocument GetPropertyList(string archive, string reference, int classid);

        XmlDocument ConvertAdxLiteEToAdx(string archive, string reference);

        XmlDocument CacheCustomEnumerations(string archive, string reference);

        /// <summary>
        /// quantity is a string, and the result is an XmlNode rather than an XmlDocument.
        /// </summary>
        XmlNode GetAvailableInstanceIds(string archive, string quantity);
    }

    /// <summary>
    /// .NET COM interface class.
    /// </summary>
    [Guid("06198BCB-0B79-4A9A-9F8A-FF5BED5CB9C9")]
    [ComVisible(true)]
    public interface ISctComApiInterface
    {
        bool Connect(string userName, string password, Int32 timeout);

        string GetSCTVersion();

        string RetrieveArchiveNames();

        string GetAllItemsTree(string archive, string reference, int depth, bool returnExtensions);

        string GetSpacesTree(string archive, string reference, int depth, bool returnExtensions);

        string GetEquipmentTree(string archive, string reference, int depth, bool returnExtensions);

        /// <summary>
        /// Because properties is passed by ref, the implementation can replace the caller's array
        /// reference.
        /// </summary>
        string ReadObject(string archive, string reference, ref string[] properties);

        string ReadObjects(string archive, string reference);

        string GetEnumString(Int32 setId, Int32 enumId);

        string GetEnumSet(Int32 setId);

        string GetResourcesList(string archive, string reference);

        string ReadFile(string archive, string reference, string attributeId);

        string WriteFile(string archive, string reference, string attributeId, string file);

        /// <summary>
        /// Takes the objects as an XML string instead of an XmlDocument.
        /// </summary>
        string CreateObjects(string archive, string xml);

        string UpgradeArchive(string archive, bool upgradeDevices);

        string ModifyObjects(string archive, string xml);

        int DeleteObjects(string archive, string reference);

        string GetConfigView(string archive, string reference, Int32 classid);

        string GetExtensionViews(string archive, string reference, Int32 classid);

        string GetChildrenClasses(string archive, string reference, Int32 classid);

        string GetPropertyList(string archive, string reference, Int32 classid);

        string CacheCustomEnumerations(string archive, string reference);

        /// <summary>
        /// Exists only on the COM interface, which has no counterpart in the .NET contract.
        /// </summary>
        void Disconnect();

        /// <summary>
        /// The archive's position varies: it is first in most members, third here before the
        /// optional privateKey, and last in GenerateCertSigningRequest. Since all of these are
        /// strings, a misplaced archive still compiles.
        /// </summary>
        UInt16 WriteCertificate(string certificate, string reference, string archive, string privateKey = null);

        UInt16 DeleteCertificate(string archive, string certificateId);

        /// <summary>
        /// The certificate members return XmlNode, while the earlier members of this interface
        /// return strings.
        /// </summary>
        XmlNode GetAllCertificates(string archive);

        XmlNode GetCertificateById(string archive, string certificateId);

        XmlNode GetCertificateByReference(string archive, string reference);

        XmlNode GetRootCertificates(string archive);

        XmlNode GetAllCertSigningRequests(string archive);

        XmlNode GetCertSigningRequest(string archive, string reference);

        /// <summary>
        /// Either date may be null, and the nullable values are passed through as declared.
        /// </summary>
        UInt16 GenerateSelfSignedCert(string archive, string reference, DateTime? validFrom, DateTime? validTo);

        UInt16 DeleteCertSigningRequest(string archive, string reference);

        /// <summary>
        /// archive comes last here, after the seven request fields.
        /// </summary>
        XmlNode GenerateCertSigningRequest(string reference, string orgName, string orgUnit, string city, string state, string country, string email, string archive);

        XmlNode GetAvailableInstanceIds(string archive, string quantity);
    }
}
