/*
 * Puts the generated archive SOAP proxy behind the secure protocol base, so that every archive,
 * certificate and signing-request call runs through the base's AddSoapHeader before going to the
 * proxy. The constructors build a new proxy and give it to the base, which holds it as proxyClass,
 * and keep a typed reference to it in arch. Open and Close rebuild or drop that pair.
 * SctArchiveName writes into the proxy's ArchiveValue header object and sets IsSctUrl to match, so
 * it affects the header-carrying calls made after it.
 */
using SolreTra.GarvevexIII.Sct.WebReferences;
using SolreTra.GarvevexIII.Security;
using System;
using System.Web.Services.Protocols;
using System.Xml;

namespace SolreTra.GarvevexIII.Sct.Security
{
    public class SecureSctArchiveInterfaceProxy : SecureWebServiceProtocol
    {
        /// <summary>
        /// Typed view of the base's proxyClass, and both must point at the same instance. The
        /// constructor and Open both refresh it from proxyClass, while Close clears only this
        /// field.
        /// </summary>
        private ArchiveSctInterfaceProxy arch;
        public SecureSctArchiveInterfaceProxy() : this(string.Empty) { }

        /// <summary>
        /// The proxy is created and passed to the base constructor first, and Hostname is assigned
        /// afterwards, so the base already holds the proxy when the host name arrives.
        /// </summary>
        public SecureSctArchiveInterfaceProxy(string hostName)
            : base(new ArchiveSctInterfaceProxy())
        {
            this.Hostname = hostName;
            this.arch = (ArchiveSctInterfaceProxy)this.proxyClass;
        }

        /// <summary>
        /// Chains to the host-name constructor, so Port is always set after Hostname.
        /// </summary>
        public SecureSctArchiveInterfaceProxy(string hostName, UInt16 port)
            : this(hostName) { this.Port = port; }

        public XmlNode RetrieveArchiveNames()
        {
            // Every wrapper below follows the same pattern: the base's AddSoapHeader runs right
            // before each request rather than once per instance, then the arguments go to the
            // proxy unchanged and its result or exception comes straight back.
            AddSoapHeader();
            return this.arch.RetrieveArchiveNames();
        }

        public UInt16 WriteCertificate(string certificate, string reference, string privateKey = null)
        {
            AddSoapHeader();
            return this.arch.WriteCertificate(certificate, reference, privateKey);
        }

        public XmlNode GetAllCertificates()
        {
            AddSoapHeader();
            return this.arch.GetAllCertificates();
        }

        public XmlNode GetCertificateById(string certificateId)
        {
            AddSoapHeader();
            return this.arch.GetCertificateById(certificateId);
        }

        public XmlNode GetCertificateByReference(string reference)
        {
            AddSoapHeader();
            return this.arch.GetCertificateByReference(reference);
        }

        public XmlNode GetDownloadedCertificatesByReference(string[] references)
        {
            AddSoapHeader();
            return this.arch.GetDownloadedCertificatesByReference(references);
        }

        public XmlNode GetRootCertificates()
        {
            AddSoapHeader();
            return this.arch.GetRootCertificates();
        }

        public XmlNode OpenArchive()
        {
            AddSoapHeader();
            return this.arch.OpenArchive();
        }

        public XmlNode CloseArchive()
        {
            AddSoapHeader();
            return this.arch.CloseArchive();
        }

        public XmlNode GenerateCertSigningRequest(string reference, string orgName, string orgUnit, string city, string state, string country, string email)
        {
            AddSoapHeader();
            return this.arch.GenerateCertSigningRequest(reference, orgName, orgUnit, city, state, country, email);
        }

        public XmlNode GetAllCertSigningRequests()
        {
            AddSoapHeader();
            return this.arch.GetAllCertSigningRequests();
        }

        public XmlNode GetCertSigningRequest(string reference)
        {
            AddSoapHeader();
            return this.arch.GetCertSigningRequest(reference);
        }

        public UInt16 DeleteCertificate(string certificateId)
        {
            AddSoapHeader();
            return this.arch.DeleteCertificate(certificateId);
        }
        public UInt16 DeleteCertSigningRequest(string reference)
        {
            AddSoapHeader();
            return this.arch.DeleteCertSigningRequest(reference);
        }

        public UInt16 GenerateSelfSignedCert(string reference, DateTime? validFrom, DateTime? validTo)
        {
            AddSoapHeader();
            return this.arch.GenerateSelfSignedCert(reference, validFrom, validTo);
        }

        public XmlNode ToolApi(string reference, string type, string data)
        {
            AddSoapHeader();
            return this.arch.ToolApi(reference, type, data);
        }

        /// <summary>
        /// Builds a new proxy only when proxyClass is null. If proxyClass still holds an instance,
        /// nothing changes, and that includes leaving arch null after Close.
        /// </summary>
        public void Open()
        {
            if (this.proxyClass == null)
            {
                this.proxyClass = new ArchiveSctInterfaceProxy();
                this.arch = (ArchiveSctInterfaceProxy)this.proxyClass;
            }
        }

        public void Close()
        {
            // Disposes through the base before clearing arch. After this, the forwarding methods
            // fail on the null arch unless Open has set it again.
            this.Dispose();
            this.arch = null;
        }

        public string SctArchiveName
        {
            get { return this.arch.ArchiveValue.Name; }
            set
            {
                // Null clears IsSctUrl, and any other value sets it, so "" still makes IsSctUrl
                // true. The name is then stored on the ArchiveValue header object, which the proxy
                // sends with every call except RetrieveArchiveNames.
                if (value == null)
                    this.IsSctUrl = false;
                else
                    this.IsSctUrl = true;
                this.arch.ArchiveValue.Name = value;
            }
        }

    }
}
