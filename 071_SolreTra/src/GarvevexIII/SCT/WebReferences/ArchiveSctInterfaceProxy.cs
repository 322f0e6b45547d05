/*
 * Client-side SOAP proxy for the archive web service, with one method per remote operation. Each
 * method calls the inherited Invoke with the operation name and its arguments in declaration
 * order, then casts the first result element to the declared return type. Attributes on each
 * method control how the call is serialized: document/literal with wrapped parameters, a
 * SOAPAction built from the service namespace plus the operation name, and the headers listed by
 * SoapHeaderAttribute. Every operation sends the LoginResult header, and every operation except
 * RetrieveArchiveNames also sends the public ArchiveValue field, so the archive name set there
 * goes with most requests.
 */
using System;
using System.Xml;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Diagnostics;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebServices;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Sct.WebReferences
{
    /// <summary>
    /// DebuggerStepThrough makes the debugger step over these methods. The WebServiceBinding
    /// namespace is repeated as RequestNamespace and ResponseNamespace on every method, so changing
    /// it means changing it in every one of them.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "ArchiveInterfaceSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive")]
    public class ArchiveSctInterfaceProxy : GarvevexSoapHttpClientProtocol
    {
        /// <summary>
        /// Public, initialized header object, so callers can set its Name without a null check.
        /// Because SoapHeaderAttribute names it, its current contents are serialized into the
        /// request header of each operation that lists it.
        /// </summary>
        public SolreTra.GarvevexIII.WebServices.Archive ArchiveValue = new SolreTra.GarvevexIII.WebServices.Archive();
        /// <summary>
        /// Sets a fixed local default endpoint. Any other target depends on Url being reassigned
        /// after construction.
        /// </summary>
        public ArchiveSctInterfaceProxy() { this.Url = "http://localhost/GarvevexIII/Tool/Archive/Archive.asmx"; }


        /// <summary>
        /// This operation lists only LoginResult, so whatever ArchiveValue holds is not sent with
        /// it. The two-part action string is one constant, the namespace plus the operation name,
        /// as with every method below.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/RetrieveArchiv"
            +"eNames", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode RetrieveArchiveNames()
        {
            // An empty argument array matches the empty signature. The returned XML element
            // arrives as an XmlNode, and a null results[0] passes through as null.
            object[] results = this.Invoke("RetrieveArchiveNames", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }


        /// <summary>
        /// ToolApi sends both headers, and its three free-form strings reach the service only as
        /// wrapped literal parameters named after the C# parameters.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/ToolApi", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode ToolApi(string reference, string type, string data)
        {
            // Invoke matches array elements to the method's parameters by position, so this order
            // must follow the signature exactly. Swapping type and data would still compile but
            // send the values under the wrong element names.
            object[] results = this.Invoke("ToolApi", new object[] {
                        reference,
                        type,
                        data});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/OpenArchive"
            +"", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode OpenArchive()
        {
            // Takes no arguments, so the archive it acts on can only come from the ArchiveValue
            // header. The header's Name must therefore be set before the call.
            object[] results = this.Invoke("OpenArchive", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/CloseArchive"
            +"", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode CloseArchive()
        {
            // Like OpenArchive, the only archive-specific input is the ArchiveValue header sent
            // with the request.
            object[] results = this.Invoke("CloseArchive", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/WriteCertific"
            +"ate", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort WriteCertificate(string certificate, string reference, string privateKey = null)
        {
            // A caller that omits privateKey passes null, and that null is placed in the argument
            // array like any other value.
            object[] results = this.Invoke("WriteCertificate", new object[] {
                        certificate,
                        reference,
                        privateKey});
            // This is an unboxing cast, so results[0] must be a boxed ushort. A boxed int such as
            // 0 would throw InvalidCastException, and a null result throws NullReferenceException.
            return ((ushort)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetAllCertif"
            +"icates", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetAllCertificates()
        {
            // Returns the whole response node. Any filtering or parsing of the certificates is
            // left to the caller.
            object[] results = this.Invoke("GetAllCertificates", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetCertifica"
            +"teById", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetCertificateById(string certificateId)
        {
            // The id travels as a string, so no numeric validation happens on this side.
            object[] results = this.Invoke("GetCertificateById", new object[] {
                        certificateId});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetCertifica"
            +"teByReference", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetCertificateByReference(string reference)
        {
            // Same shape as GetCertificateById, but the lookup key is the reference string.
            object[] results = this.Invoke("GetCertificateByReference", new object[] {
                        reference});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetDownloade"
            +"dCertificatesByReference", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetDownloadedCertificatesByReference(string[] references)
        {
            // The string array is wrapped as one element of a new object array, so Invoke receives
            // a single argument. Passing references directly would let the string[] convert to
            // object[] and spread each reference into a separate argument, so with two references
            // Invoke would get two parameters instead of one array.
            object[] results = this.Invoke("GetDownloadedCertificatesByReference", new object[] {
                        references});
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetRootCertif"
            +"icates", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetRootCertificates()
        {
            // Same shape as GetAllCertificates, with no arguments and an XmlNode result.
            object[] results = this.Invoke("GetRootCertificates", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/DeleteCertif"
            +"icate", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort DeleteCertificate(string certificateId)
        {
            // Returns a ushort status through the same unboxing rule as WriteCertificate.
            object[] results = this.Invoke("DeleteCertificate", new object[] {
                        certificateId});
            return ((ushort)(results[0]));
        }


        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/DeleteCertSig"
            +"ningRequest", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort DeleteCertSigningRequest(string reference)
        {
            // The reference string identifies the signing request. The status comes back through
            // the same ushort unboxing cast.
            object[] results = this.Invoke("DeleteCertSigningRequest", new object[] {
                        reference});
            return ((ushort)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GenerateSelf"
            +"SignedCert", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ushort GenerateSelfSignedCert(string reference, System.Nullable<System.DateTime> validFrom, System.Nullable<System.DateTime> validTo)
        {
            // Each nullable date is boxed on the way into the array: a null DateTime? becomes a
            // null reference, and a set value becomes a boxed DateTime.
            object[] results = this.Invoke("GenerateSelfSignedCert", new object[] {
                        reference,
                        validFrom,
                        validTo});
            return ((ushort)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GenerateCert"
            +"SigningRequest", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GenerateCertSigningRequest(string reference, string orgName, string orgUnit, string city, string state, string country, string email)
        {
            // Seven strings with no type difference between them, so the compiler cannot catch a
            // swapped pair such as city and state. Their order here must match the signature.
            object[] results = this.Invoke("GenerateCertSigningRequest", new object[] {
                        reference,
                        orgName,
                        orgUnit,
                        city,
                        state,
                        country,
                        email});
            // The generated request is returned as an XmlNode, while the certificate-writing
            // operations return ushort codes.
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetAllCertSig"
            +"ningRequests", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetAllCertSigningRequests()
        {
            // No arguments. The result is whatever node the service returns for all signing
            // requests.
            object[] results = this.Invoke("GetAllCertSigningRequests", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Archive/Archive/GetCertSigni"
            +"ngRequest", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices/Archive/Archive", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetCertSigningRequest(string reference)
        {
            // The single-reference version of GetAllCertSigningRequests. It uses the same headers
            // and the same cast.
            object[] results = this.Invoke("GetCertSigningRequest", new object[] {
                        reference});
            return ((System.Xml.XmlNode)(results[0]));
        }

    }
}
