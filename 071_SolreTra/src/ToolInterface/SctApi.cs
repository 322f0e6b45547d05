/*
 * Wraps one SecureSctArchiveInterfaceProxy in an API that both COM clients and .NET callers use to
 * manage certificates and signing requests, and to read or change archive objects, trees,
 * enumerations and files. A Connect overload creates the proxy, logs in, and stores the proxy with
 * a timeout in milliseconds. Later calls set Timeout, and in most cases SctArchiveName, on that
 * shared proxy and then forward to it, usually through ToolApi(reference, command, argument).
 * Public methods return XmlDocument copies, nodes or numbers. The explicit ISctComApiInterface
 * members forward to them and turn the result into a markup string or number. Failures become
 * null, 0, 1023, an exception message or the ExceptionReturn status document, depending on the
 * method, and enumeration lookups use a cache that only CacheCustomEnumerations fills.
 */
using SolreTra.GarvevexIII.Sct.Security;
using System;
using System.Runtime.InteropServices;
using System.Web.Services;
using System.Xml;
using System.Globalization;
using System.Resources;

namespace SolreTra.ToolInterface
{
    /// <summary>
    /// The fixed Guid and ClassInterfaceType.None mean COM gets no class interface of its own and
    /// reaches the object only through the interfaces it implements. Members marked
    /// ComVisible(false) are hidden from COM. That is why most of them have an explicit
    /// ISctComApiInterface twin, which forwards to them and converts arguments or results into
    /// strings and numbers.
    /// </summary>
    [Guid("8002684D-08E7-4609-83A1-B7D7A00681FE")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class SctApi : ISctApiInterface, ISctComApiInterface
    {
        /// <summary>
        /// The proxy shared by every call. It is null until a Connect succeeds, and again after a
        /// failed Connect or a successful Disconnect. SctArchiveName and Timeout are properties of
        /// this one object, so each call sets what it needs again, and those values stay set for
        /// later calls.
        /// </summary>
        private SecureSctArchiveInterfaceProxy ws;
        /// <summary>
        /// Fixed en-US culture used when numbers become ToolApi argument text, so that text does
        /// not depend on the thread's current culture. On values that are already strings,
        /// ToString(english) returns the same string unchanged.
        /// </summary>
        private readonly System.Globalization.CultureInfo english = new System.Globalization.CultureInfo("en-US");
        /// <summary>
        /// Cache of custom enumeration data, written only by CacheCustomEnumerations. Lookups
        /// expect s elements with an i attribute, holding e elements with i and n attributes. While
        /// it is null, local lookups in GetEnumString give "text not found", and GetEnumSet returns
        /// null for ids 30000 to 34000.
        /// </summary>
        private XmlNode userDictionary;
        public SctApi()
        {
        }
        /// <summary>
        /// Object constructor
        /// </summary>
        /// <param name="ws"></param>
        /// <param name="timeout"></param>
        private SctApi(SecureSctArchiveInterfaceProxy ws, int timeout)
        {
            // Only the Connect overloads call this constructor. The object they return therefore
            // shares the already logged-in proxy and the converted timeout rather than holding a
            // session of its own.
            this.ws = ws;
            this.timeout = timeout;
        }

        /// <summary>
        /// Value is in milliseconds. The default of 120000 equals the 120 seconds that Connect uses
        /// by default, and each Connect overwrites it with seconds times 1000.
        /// </summary>
        private int timeout = 120000;

        #region connect - disconnect

        [ComVisible(false)]
        public SctApi Connect(string userName, string password, int timeout = 120)
        {
            // Logs in against localhost. On success, this instance and the returned one hold the
            // same proxy and timeout, so calls through either act on one session. For example, a
            // timeout of 30 gives 30000 ms on both.
            try
            {
                this.ws = new SecureSctArchiveInterfaceProxy("localhost");
                this.ws.Login(userName, password);
                this.timeout = timeout * 1000; //convert seconds into milliseconds
                return new SctApi(ws,this.timeout);
            }
            catch (System.Exception e)
            {
                // Any failure in building the proxy or in Login leaves this instance without a
                // proxy. It is reported only as a null result, and the exception itself is
                // discarded.
                this.ws = null;
                return null;
            }
        }

        bool ISctComApiInterface.Connect(string userName, string password, int timeout)
        {
            // COM form of the localhost Connect. COM callers get back only a flag, so the session
            // is kept on this instance itself. A failed Login clears the proxy and gives false.
            try
            {
                this.ws = new SecureSctArchiveInterfaceProxy("localhost");
                this.ws.Login(userName, password);
                this.timeout = timeout * 1000; //conver seconds into milliseconds

                SctApi con = new SctApi(ws, this.timeout);
                if (con != null)
                    return true;
                else
                {
                    this.ws = null;
                    return false;
                }
            }
            catch (System.Exception e)
            {
                this.ws = null;
                return false;
            }
        }

        [ComVisible(false)]
        public void Disconnect()
        {
            // Closes the shared proxy, which also ends the session for any SctApi returned by
            // Connect. If Close throws, including when no proxy exists, the exception is discarded
            // and ws keeps its old value.
            try
            {
                ws.Close();
                ws = null;
            }
            catch (System.Exception e)
            {

            }
        }

        void ISctComApiInterface.Disconnect()
        {
            try
            {
                // Disconnect already catches its own exceptions. This wrapper only exposes it to
                // COM.
                Disconnect();
            }
            catch (System.Exception e)
            {

            }
        }

        [ComVisible(false)]
        public SctApi Connect(string userName, string password, string hostOrIp, int timeout = 120)
        {
            try
            {
                // Same steps as the localhost overload, but against the given host name or
                // address. This overload is hidden from COM, and the only explicit COM Connect
                // here uses localhost.
                this.ws = new SecureSctArchiveInterfaceProxy(hostOrIp);
                this.ws.Login(userName, password);
                this.timeout = timeout * 1000; //convert seconds into milliseconds
                return new SctApi(ws,this.timeout);
            }
            catch (System.Exception e)
            {
                this.ws = null;
                return null;
            }
        }
        #endregion

        #region ro-methods
        [ComVisible(false)]
        public string GetSCTVersion()
        {
            try
            {
                // Replaces the archive name left by the previous call with an empty string before
                // asking for the version. That name then stays on the proxy.
                ws.SctArchiveName = "";
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi("", "GetSctVersion", "");
                return xn.InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                // On failure, the exception message is returned in place of the version string.
                return e.Message; 
            }
        }

        string ISctComApiInterface.GetSCTVersion()
        {
            try
            {
                return GetSCTVersion();
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument RetrieveArchiveNames()
        {
            try
            {
                // Only Timeout is set here. The archive name left by an earlier call stays on the
                // proxy.
                ws.Timeout = timeout;
                XmlNode xn = ws.RetrieveArchiveNames();
                XmlDocument xd = new XmlDocument();
                // LoadXml on the OuterXml text puts the result into a new XmlDocument, so changes
                // the caller makes do not reach the node the proxy returned.
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message); 
            }
        }

        [ComVisible(false)]
        public ushort WriteCerificate(string certificate, string reference, string archive, string privateKey=null)
        {
            try
            {
                // Returns the proxy's ushort result as it is. Any exception yields 0 instead, the
                // value every ushort certificate method here returns on failure.
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.WriteCertificate(certificate, reference, privateKey);
            }
            catch (System.Exception e)
            {

            }
            return 0;
        }

        [ComVisible(false)]
        public XmlNode GetAllCertificates(string archive)
        {
            try
            {
                // The certificate and signing-request readers all follow one pattern: select the
                // archive, set the timeout, forward, and return null on any exception rather than
                // a status document.
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetAllCertificates();
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode GetCertificateById(string archive, string certificateId)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetCertificateById(certificateId);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode GetCertificateByReference(string archive, string reference)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetCertificateByReference(reference);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode GetDownloadedCertificatesByReference(string archive, string[] references)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The whole reference array goes to the proxy in one call. A null or empty array
                // is not checked here.
                return ws.GetDownloadedCertificatesByReference(references);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode GetRootCertificates(string archive)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetRootCertificates();
            }
            catch (System.Exception e)
            {
                return null;
            }
        }


        [ComVisible(false)]
        public XmlNode OpenArchive(string archive)
        {
            try
            {
                // The archive given here stays selected on the proxy after OpenArchive returns,
                // and later calls that set no archive name use it.
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.OpenArchive();
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode CloseArchive(string archive)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.CloseArchive();
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public ushort DeleteCertificate(string archive, string certificateId)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.DeleteCertificate(certificateId);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        [ComVisible(false)]
        public ushort DeleteCertSigningRequest(string archive, string reference)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.DeleteCertSigningRequest(reference);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        [ComVisible(false)]
        public XmlNode GenerateCertSigningRequest(string reference, string orgName, string orgUnit, string city, string state, string country, string email, string archive)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Arguments go to the proxy in a different order from this method's own. Here
                // archive comes last and is used only to set SctArchiveName.
                return ws.GenerateCertSigningRequest(reference, orgName, orgUnit, city, state, country, email);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }


        [ComVisible(false)]
        public XmlNode GetAllCertSigningRequests(string archive)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetAllCertSigningRequests();
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlNode GetCertSigningRequest(string archive, string reference)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                return ws.GetCertSigningRequest(reference);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public ushort GenerateSelfSignedCert(string archive, string reference, DateTime? validFrom, DateTime? validTo)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // A null validFrom or validTo is passed on unchanged to the proxy.
                return ws.GenerateSelfSignedCert(reference, validFrom, validTo);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        string ISctComApiInterface.RetrieveArchiveNames()
        {
            try
            {
                // Goes through the public method. A failure there has already become the
                // ExceptionReturn document, so its markup is returned, for example <status
                // note="...">1023</status>.
                XmlNode xn = RetrieveArchiveNames();
                return xn.InnerXml.ToString(english);

            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        ushort ISctComApiInterface.WriteCertificate(string certificate, string reference, string archive, string privateKey)
        {
            try
            {
                // The inner method already turns its failures into 0, so this catch only covers
                // exceptions that escape it.
                return WriteCerificate(certificate, reference, archive, privateKey);
            }
            catch (System.Exception e)
            {

            }
            return 0;
        }

        XmlNode ISctComApiInterface.GetAllCertificates(string archive)
        {
            try
            {
                // Returns whatever the public method gives, so failure still arrives here as null.
                return GetAllCertificates(archive);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        XmlNode ISctComApiInterface.GetCertificateById(string archive, string certificateId)
        {
            try
            {
                return GetCertificateById(archive, certificateId);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        XmlNode ISctComApiInterface.GetCertificateByReference(string archive, string reference)
        {
            try
            {
                return GetCertificateByReference(archive, reference);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        XmlNode ISctComApiInterface.GetRootCertificates(string archive)
        {
            try
            {
                return GetRootCertificates(archive);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        ushort ISctComApiInterface.DeleteCertificate(string archive, string certificateId)
        {
            try
            {
                // A failed delete inside the public method already comes back as 0.
                return DeleteCertificate(archive, certificateId);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        ushort ISctComApiInterface.DeleteCertSigningRequest(string archive, string reference)
        {
            try
            {
                return DeleteCertSigningRequest(archive, reference);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        [ComVisible(false)]
        public XmlNode GetAvailableInstanceIds(string archive, string quantity)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The quantity text goes unchanged as the ToolApi argument, with an empty
                // reference. It is not parsed or checked here.
                return ws.ToolApi("", "GetAvailableInstanceIds", quantity);
            }
            catch (System.Exception e)
            {
                // Unlike the certificate readers, a failure here returns the ExceptionReturn
                // status document instead of null.
                return ExceptionReturn(e.Message);
            }
        }

        XmlNode ISctComApiInterface.GetAvailableInstanceIds(string archive, string quantity)
        {
            try
            {
                // The public method already converts failures to the status document. The catch
                // here only rebuilds one for exceptions that escape it.
                return GetAvailableInstanceIds(archive, quantity);
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        XmlNode ISctComApiInterface.GenerateCertSigningRequest(string reference, string orgName, string orgUnit, string city, string state, string country, string email, string archive)
        {
            try
            {
                // Parameter order matches the public method, with archive last.
                return GenerateCertSigningRequest(reference, orgName, orgUnit, city, state, country, email, archive);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        XmlNode ISctComApiInterface.GetAllCertSigningRequests(string archive)
        {
            try
            {
                return GetAllCertSigningRequests(archive);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        XmlNode ISctComApiInterface.GetCertSigningRequest(string archive, string reference)
        {
            try
            {
                return GetCertSigningRequest(archive, reference);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        ushort ISctComApiInterface.GenerateSelfSignedCert(string archive, string reference, DateTime? validFrom, DateTime? validTo)
        {
            try
            {
                return GenerateSelfSignedCert(archive, reference, validFrom, validTo);
            }
            catch (System.Exception e)
            {
                return 0;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetExtensionViews(string archive, string reference, int classid)
        {
            // The document is created before the try but returned only if the call and the parse
            // both succeed. Any failure returns the separate ExceptionReturn document instead.
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The class id is sent as its en-US decimal text, so 42 becomes "42".
                XmlNode xn = ws.ToolApi(reference, "GetExtensionViews", classid.ToString(english));
                xd.LoadXml(xn.OuterXml);
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }

            return xd;
        }

        string ISctComApiInterface.GetExtensionViews(string archive, string reference, int classid)
        {
            try
            {
                // Returns the document's markup. If GetExtensionViews failed, this is the markup
                // of the status document, not an exception message.
                return GetExtensionViews(archive, reference, classid).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetChildrenClasses(string archive, string reference, int classid)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Same request shape as GetExtensionViews: reference, command name, and the class
                // id as text.
                XmlNode xn = ws.ToolApi(reference, "GetChildrenClasses", classid.ToString(english));
                xd.LoadXml(xn.OuterXml);

            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);

            }

            return xd;
        }

        string ISctComApiInterface.GetChildrenClasses(string archive, string reference, int classid)
        {
            try
            {
                return GetChildrenClasses(archive, reference, classid).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetPropertyList(string archive, string reference, int classid)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Same shape again; only the command name differs.
                XmlNode xn = ws.ToolApi(reference, "GetPropertyList", classid.ToString(english));
                xd.LoadXml(xn.OuterXml);

            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);

            }

            return xd;
        }

        string ISctComApiInterface.GetPropertyList(string archive, string reference, int classid)
        {
            try
            {
                return GetPropertyList(archive, reference, classid).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument UpgradeArchive(string archive, bool upgradeDevices)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // bool.ToString gives "True" or "False", and the english culture does not change
                // that text. The reference is empty, so only the archive name selects the target.
                XmlNode xn = ws.ToolApi("", "UpgradeArchive", upgradeDevices.ToString(english));
                xd.LoadXml(xn.OuterXml);
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);

            }

            return xd;
        }

        string ISctComApiInterface.UpgradeArchive(string archive, bool upgradeDevices)
        {
            try
            {
                return UpgradeArchive(archive, upgradeDevices).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetAllItemsTree(string archive, string reference, int depth, bool returnExtensions)
        {
            // The three tree methods differ only in the command name they pass to GetView.
            return GetView("GetAllItemsTree", archive, reference, depth, returnExtensions);
        }

        [ComVisible(false)]
        public XmlDocument GetSpacesTree(string archive, string reference, int depth, bool returnExtensions)
        {
            return GetView("GetSpacesTree", archive, reference, depth, returnExtensions);
        }

        [ComVisible(false)]
        public XmlDocument GetEquipmentTree(string archive, string reference, int depth, bool returnExtensions)
        {
            return GetView("GetEquipmentTree", archive, reference, depth, returnExtensions);
        }

        private XmlDocument GetView(string viewName, string archive, string reference, int depth, bool returnExtensions)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Packs both options into one argument, separated by a semicolon. For example,
                // depth 3 with returnExtensions true is sent as "3;True".
                XmlNode xn = ws.ToolApi(reference, viewName, depth.ToString(english) + ";" + returnExtensions.ToString());
                xd.LoadXml(xn.OuterXml);
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }

            return xd;
        }

        string ISctComApiInterface.GetAllItemsTree(string archive, string reference, int depth, bool returnExtensions)
        {
            try
            {
                // If GetView failed, this returns the status markup rather than a message.
                return GetAllItemsTree(archive, reference, depth, returnExtensions).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        string ISctComApiInterface.GetSpacesTree(string archive, string reference, int depth, bool returnExtensions)
        {
            try
            {
                return GetSpacesTree(archive, reference, depth, returnExtensions).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        string ISctComApiInterface.GetEquipmentTree(string archive, string reference, int depth, bool returnExtensions)
        {
            try
            {
                return GetEquipmentTree(archive, reference, depth, returnExtensions).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument ReadObject(string archive, string reference, UInt16[] properties)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                // Builds a semicolon-separated list, so properties {5, 12, 100} become "5;12;100".
                // An empty array throws at properties[0] and a null array throws too; both cases
                // end in ExceptionReturn before the proxy is called.
                string strProperties = properties[0].ToString(english);
                for (int i = 1; i < properties.Length; i++)
                {
                    strProperties += ";" + properties[i].ToString(english);
                }
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi(reference, "ReadObject", strProperties);
                xd.LoadXml(xn.OuterXml);
            }
            catch(System.Exception e)
            {
                return ExceptionReturn(e.Message);

            }
            return xd;
        }

        string ISctComApiInterface.ReadObject(string archive, string reference, ref string[] properties) 
        {
            try
            {
                // Each string is converted with Convert.ToUInt16, so "70000" raises
                // OverflowException and "abc" raises FormatException. Either one is returned as
                // message text. The ref array is only read, never written back.
                UInt16[] ints = Array.ConvertAll(properties, e => Convert.ToUInt16(e));
                return ReadObject(archive, reference, ints).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        } 

        [ComVisible(false)]
        public XmlDocument ReadObjects(string archive, string reference)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Sends an empty argument string together with the reference.
                XmlNode xn = ws.ToolApi(reference, "ReadObjects", "");
                xd.LoadXml(xn.OuterXml);
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
            return xd;
        }

        string ISctComApiInterface.ReadObjects(string archive, string reference)
        {
            try
            {
                return ReadObjects(archive, reference).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public string GetEnumString(int setId, int enumId)
        {
            // Chooses between a local lookup in userDictionary and a remote call. The local cases
            // are: any setId of 30000 or more; setId 801 or 802 with enumId of 30000 or more; and
            // setId 33 with enumId of 100 or more when the cache holds a set 33. For example,
            // (801, 30005) is local, (801, 5) goes to the proxy, and (33, 150) goes to the proxy
            // unless set 33 was cached.
            try
            {
                //if not found probably it is a temp enumset either user defined or set in the tool
                if (setId >= 30000 || (setId == 801 && enumId >= 30000) || (setId == 802 && enumId >= 30000) || (setId == 33 && ModifiedAuthorizationSet33() && enumId >= 100))
                {
                    if (userDictionary != null)
                    {
                        // The ids are put into the XPath as their decimal text, and
                        // SelectSingleNode takes the first match. The descendant:: axis lets the e
                        // element sit at any depth below its set.
                        XmlNode xnSet = userDictionary.SelectSingleNode("//s[@i='" + setId + "']");
                        if (xnSet != null)
                        {
                            XmlNode xnEnum = xnSet.SelectSingleNode("descendant::e[@i='" + enumId + "']");
                            if (xnEnum != null)
                            {
                                return xnEnum.Attributes["n"].Value;
                            }
                        }
                    }
                    // Returned for every local case the cache cannot answer, including when
                    // nothing was cached. These cases never reach the proxy.
                    return "text not found";
                }
                else
                {
                    // Only Timeout is set, so the archive is whatever an earlier call left on the
                    // proxy. The set id goes in the reference position, the enum id goes as the
                    // argument, and only the node's inner text is returned.
                    ws.Timeout = timeout;
                    XmlNode xn = ws.ToolApi(setId.ToString(english), "GetEnumString", enumId.ToString(english));
                    return xn.InnerText;
                }

            }
            catch(Exception ex)
            {
                // Any exception, such as an e element without an n attribute, yields null rather
                // than a message.
                return null;
            }
        }

        /// <summary>
        /// This method determines if the authorization set 33 for this archive contains modifications
        /// </summary>
        /// <returns></returns>
        private bool ModifiedAuthorizationSet33()
        {
            // True as soon as the cache contains any set with i='33', whatever entries it holds.
            // GetEnumString uses this to decide whether ids of 100 or more in set 33 are looked up
            // locally.
            if(userDictionary != null && userDictionary.SelectSingleNode("//s[@i='33']") != null)
            {
                return true;
            }
            return false;
        }

        string ISctComApiInterface.GetEnumString(int setId, int enumId)
        {
            try
            {
                return GetEnumString(setId, enumId);
            }
            catch (System.Exception e)
            {
                return null;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetEnumSet(int setId)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                XmlNode xn;
                //detect the user defined sets
                if (setId >= 30000 && setId <= 34000)
                {
                    // Ids from 30000 through 34000 inclusive are answered only from the cache and
                    // never sent to the proxy. GetEnumString treats every id from 30000 up as
                    // local, so an id above 34000 is local there but remote here.
                    if (userDictionary != null)
                    {
                        XmlNode xnSet = userDictionary.SelectSingleNode("//s[@i='" + setId + "']");
                        if (xnSet != null)
                        {
                            // Builds <set id="..."> with one <enum id text> child for each child
                            // node of the cached set, copying its i and n values. A child without
                            // those attributes throws, and the call then returns the status
                            // document.
                            XmlElement xe = xd.CreateElement("set");
                            xe.SetAttribute("id", setId.ToString(new CultureInfo("en-US")));
                            xd.AppendChild(xe);
                            foreach (XmlNode xnEnum in xnSet)
                            {
                                XmlElement xnE = xd.CreateElement("enum");
                                xnE.SetAttribute("id", xnEnum.Attributes["i"].Value);
                                xnE.SetAttribute("text", xnEnum.Attributes["n"].Value);
                                xe.AppendChild(xnE);

                            }
                            // Returns at once. The LoadXml at the end of the method is reached
                            // only on the remote path.
                            return xd;
                        }
                    }
                    // A user-defined id with no cache, or with no matching set, gives null rather
                    // than a status document.
                    return null;
                }
                else
                {
                    // Remote path. As in GetEnumString, only Timeout is set, so the archive left
                    // by an earlier call applies.
                    ws.Timeout = timeout;
                    xn = ws.ToolApi("", "GetEnumSet", setId.ToString(english));
                    //Appointment targets are influenced by user dictionary so it has to be processed here
                    if (setId == 801 || setId == 802)
                    {
                        // For sets 801 and 802, every cached entry is appended as an enum child of
                        // the returned node, after what it already holds. The result is the
                        // proxy's list plus the cached entries, with no check for duplicates.
                        if (userDictionary != null)
                        {
                            XmlNode xnSet = userDictionary.SelectSingleNode("//s[@i='" + setId + "']");
                            if (xnSet != null)
                            {
                                foreach (XmlNode xnEnum in xnSet)
                                {
                                    XmlElement xnE = xn.OwnerDocument.CreateElement("enum");
                                    xnE.SetAttribute("id", xnEnum.Attributes["i"].Value);
                                    xnE.SetAttribute("text", xnEnum.Attributes["n"].Value);
                                    xn.AppendChild(xnE); //note it is not proper place so it goes behind the set; it is still ok
                                }
                            }
                        }
                    }
                    #region modification of authorization set 33
                    // For set 33, cached entries with an id of 100 or more replace the text of the
                    // proxy's enum that has the same id; entries below 100 are left out. For
                    // example, a cached entry with i='120' and n='X' sets the text of <enum
                    // id='120'> to X.
                    if (setId == 33 && userDictionary != null)
                    {
                        XmlNode xnSet = userDictionary.SelectSingleNode("//s[@i='33']");
                        if (xnSet != null) //apply modifications if any are present
                        {
                            foreach (XmlNode xnEnum in xnSet)
                            {
                                string enumId = xnEnum.Attributes["i"].Value;
                                // int.Parse throws on a non-numeric id, and the whole call then
                                // returns the status document.
                                if (int.Parse(enumId) >= 100)
                                {
                                    // A path starting with // searches the whole document that
                                    // owns xn, not only the nodes below xn. If no enum has that
                                    // id, xnM is null, and the resulting exception turns the whole
                                    // result into the status document.
                                    XmlNode xnM = xn.SelectSingleNode("//enum[@id='" + enumId + "']");
                                    xnM.Attributes["text"].Value = xnEnum.Attributes["n"].Value;

                                }
                            }
                        }
                    }
                    #endregion
                }

                // Changes from the 801/802 and 33 steps were made on the proxy's node itself, and
                // this copies the finished node into the new document.
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch(System.Exception e)
            {
                return ExceptionReturn(e.Message);

            }
        }

        string ISctComApiInterface.GetEnumSet(int setId)
        {
            try
            {
                // A null result from the user-set branch makes .InnerXml throw, so the COM caller
                // receives the NullReferenceException message instead of markup.
                return GetEnumSet(setId).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetResourcesList(string archive, string reference)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Sends an empty argument. The result is copied into the new document before it is
                // returned.
                XmlNode xn = ws.ToolApi(reference, "GetResourcesList", "");
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.GetResourcesList(string archive, string reference)
        {
            try
            {
                // A failure arrives as the status markup produced by the public method.
                return GetResourcesList(archive, reference).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlNode ReadExcel(string filePath, int session, string action)
        {
            try
            {
                // Always selects the archive named "master", replacing any earlier choice, and
                // leaves it selected for later calls.
                ws.SctArchiveName = "master";
                ws.Timeout = timeout;
                // The file path goes in the reference position, and the action string is used as
                // the ToolApi command itself. session is formatted with the current culture,
                // unlike the english formatting used elsewhere. The proxy's node is returned
                // directly, not copied into a new document.
                XmlNode xn = ws.ToolApi(filePath, action, session.ToString());
                return xn;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        [ComVisible(false)]
        public XmlDocument ReadFile(string archive, string reference, UInt16 attributeId)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // attributeId is a UInt16, so only 0 to 65535 can reach the proxy.
                XmlNode xn = ws.ToolApi(reference, "ReadFile", attributeId.ToString(english));
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.ReadFile(string archive, string reference, string attributeId)
        {
            try
            {
                // Convert.ToUInt16 throws for text that is not numeric or lies outside 0 to 65535.
                // In those cases the exception message is returned as the result.
                return ReadFile(archive, reference,Convert.ToUInt16(attributeId)).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument WriteFile(string archive, string reference, UInt16 attributeId, string file)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Sends "attributeId;file". For example, 7 and "data" become "7;data". The number
                // is formatted by string concatenation, not through the english culture.
                XmlNode xn = ws.ToolApi(reference, "WriteFile", attributeId + ";" + file);
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch(System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.WriteFile(string archive, string reference, string attributeId, string file)
        {
            try
            {
                // A bad attributeId string fails in Convert.ToUInt16 before any proxy call is
                // made.
                return WriteFile(archive, reference, Convert.ToUInt16(attributeId), file).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument CreateObjects(string archive, XmlDocument doc)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Takes the reference from the ref attribute of the first child of the document's
                // first child, so for <root><item ref="R1"/></root> it is R1. A leading XML
                // declaration or comment would be FirstChild instead. A missing node or attribute
                // throws, and the method then returns the status document.
                XmlNode xn = ws.ToolApi(doc.FirstChild.FirstChild.Attributes["ref"].Value, "CreateObjects", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        /// <summary>
        /// Used to create objects ie scheduler entries on imperative controller in SctArchive.
        /// </summary>
        /// <param name="archive"></param>
        /// <param name="reference"></param>
        /// <param name="doc"></param>
        /// <returns>XmlDocument</returns>
        [ComVisible(false)]
        public XmlDocument ImpCreateObjects(string archive, string reference, XmlDocument doc)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Same request as CreateObjects, except that the reference is passed in explicitly
                // and the command is ImpCreateObjects. The whole document is sent as the argument.
                XmlNode xn = ws.ToolApi(reference, "ImpCreateObjects", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.CreateObjects(string archive, string xml)
        {
            XmlDocument xd = new XmlDocument();
            XmlDocument doc = new XmlDocument();
            // Parsing happens before the try, so malformed xml throws XmlException to the COM
            // caller instead of coming back as message text. The proxy call is repeated here
            // rather than forwarded to CreateObjects, so a later failure yields the exception
            // message, not status markup.
            doc.LoadXml(xml);
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi(doc.FirstChild.FirstChild.Attributes["ref"].Value, "CreateObjects", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd.InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }

        }

        [ComVisible(false)]
        public XmlDocument ModifyObjects(string archive, XmlDocument doc)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The reference is found the same way as in CreateObjects; only the command name
                // differs.
                XmlNode xn = ws.ToolApi(doc.FirstChild.FirstChild.Attributes["ref"].Value, "ModifyObjects", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.ModifyObjects(string archive, string xml)
        {
            XmlDocument xd = new XmlDocument();
            XmlDocument doc = new XmlDocument();
            // As in the COM CreateObjects, the xml is parsed outside the try, and the reference is
            // read from the first child of the first child.
            doc.LoadXml(xml);
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi(doc.FirstChild.FirstChild.Attributes["ref"].Value, "ModifyObjects", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd.InnerXml.ToString(english);
            }

            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public ushort DeleteObjects(string archive, string reference)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi(reference, "DeleteObjects", "");
                // The proxy's reply text must parse as a ushort. Any failure, including a reply
                // outside 0 to 65535, returns 1023, the same value ExceptionReturn writes into its
                // status element.
                return ushort.Parse(xn.InnerText);
            }
            catch(System.Exception e)
            {
                return 1023;
            }
        }

        int ISctComApiInterface.DeleteObjects(string archive, string reference)
        {
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                XmlNode xn = ws.ToolApi(reference, "DeleteObjects", "");
                // The call is repeated here instead of forwarded, and the reply is parsed as int.
                // So a reply above 65535 passes here, but the public method would return 1023 for
                // it.
                return int.Parse(xn.InnerText);
            }
            catch (System.Exception e)
            {
                return 1023;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetConfigView(string archive, string reference, int classid)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The class id is sent as en-US decimal text, as in GetExtensionViews.
                XmlNode xn = ws.ToolApi(reference, "GetConfigView", classid.ToString(english));
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch(System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.GetConfigView(string archive, string reference, int classid)
        {
            try
            {
                return GetConfigView(archive, reference, classid).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument ConvertAdxLiteEToAdx(string archive, string reference)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // The literal text "empty" is sent as the argument.
                XmlNode xn = ws.ToolApi(reference, "ConvertAdxLiteEToAdx", "empty");
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }


        [ComVisible(false)]
        public XmlDocument CacheCustomEnumerations(string archive, string reference)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;

                //as the api function does not ever return exception to SctApi; SctApi checks the return value and fills the document,
                //if the value is default(null) then nothing was cached
                userDictionary = ws.ToolApi(reference, "CacheCustomEnumerations", "empty");
                // The cache is replaced by whatever ToolApi returns. A null reply clears any
                // earlier dictionary and gives status 1020; a node gives 0. If ToolApi throws, the
                // assignment never happens, the previous cache stays, and the ExceptionReturn
                // document is returned.
                string status = userDictionary == null ? "1020" : "0";
                // The result is a bare <status> element, for example <status>0</status>. The
                // cached data itself is not returned to the caller.
                xd.LoadXml("<status>"+status+"</status>");
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        string ISctComApiInterface.CacheCustomEnumerations(string archive, string reference)
        {
            try
            {
                // COM callers receive the status markup as a string, for example
                // "<status>1020</status>" when nothing was cached.
                return CacheCustomEnumerations(archive, reference).InnerXml.ToString(english);
            }
            catch (System.Exception e)
            {
                return e.Message;
            }
        }

        [ComVisible(false)]
        public XmlDocument GetDeviceCodeVersion(string archive, XmlDocument doc)
        {
            XmlDocument xd = new XmlDocument();
            try
            {
                ws.SctArchiveName = archive;
                ws.Timeout = timeout;
                // Sends the caller's document markup as the argument, with an empty reference. The
                // archive argument still sets SctArchiveName.
                XmlNode xn = ws.ToolApi("", "GetDeviceCodeVersion", doc.OuterXml);
                xd.LoadXml(xn.OuterXml);
                return xd;
            }
            catch (System.Exception e)
            {
                return ExceptionReturn(e.Message);
            }
        }

        /// <summary>
        /// Shared failure result for most XmlDocument methods: a single &lt;status&gt; element
        /// whose note attribute holds the message and whose text is 1023. For example, the message
        /// "timeout" gives &lt;status note="timeout"&gt;1023&lt;/status&gt;. Quotes and ampersands
        /// in the message are escaped when the attribute is written out.
        /// </summary>
        internal XmlDocument ExceptionReturn(string message)
        {
            XmlDocument doc = new XmlDocument();
            try
            {
                XmlElement status = doc.CreateElement("status");
                doc.AppendChild(status);
                status.SetAttribute("note", message);
                status.InnerText = "1023";
                return doc;
            }
            catch (System.Exception e)
            {
                // If building the document itself fails, callers get null. Their COM wrappers then
                // fail on .InnerXml and return that exception's message.
                return null;
            }

        }
        #endregion
    }
}
