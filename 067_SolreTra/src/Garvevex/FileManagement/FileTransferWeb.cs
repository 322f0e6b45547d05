/*
 * Client-side SOAP proxy for a device file service: each public method packs its arguments into an
 * object array and hands it to Invoke, which sends a document-literal, wrapped request named after
 * that method and returns any reply values. The constructor only builds the endpoint Url from a
 * host name, and the class adds no fields of its own. The rest of each request comes from the
 * arguments and from the LoginResult header member that the attributes name. Uploads and downloads
 * move file or package data piece by piece as strings indexed by a piece number, and those
 * transfer calls also carry a session id that is passed through unchanged. Nothing in this class
 * enforces an order between calls; each one is a separate synchronous round trip.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.Garvevex.FileManagement
{
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="DeviceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device")]
    public class FileTransferWeb : GarvevexSoapHttpClientProtocol
    {
        /// <summary>
        /// Builds the proxy for one host; base() runs first, so the Url assigned below replaces any
        /// Url the base constructor may have set.
        /// </summary>
        public FileTransferWeb(String sHost)
            : base()
        {
            // Only null or "" fall back to localhost; a whitespace-only host is not caught by
            // IsNullOrEmpty and goes into the URL as it is.
            if (String.IsNullOrEmpty(sHost))
            {
                sHost = "localhost"; // defaults to localhost
            }
            // The host is inserted verbatim, so a port can be included: "dev01:8080" yields a
            // plain-HTTP URL with dev01:8080 as its authority, followed by the fixed Device.asmx
            // service path.
            this.Url = String.Format("http://{0}/GarvevexIII/WS/DeviceServices/Device.asmx", sHost);
        }

        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/PostFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void PostFile(string reference, string sFilePath, int iPieceNum, string sFileData, string sSessionID) {
            // The array order must match this method's parameter order, because Invoke serializes
            // the values by position against the method it looks up by the name "PostFile". The
            // reply carries no value, so the result array is discarded, and a SOAP fault from the
            // server surfaces as an exception.
            this.Invoke("PostFile", new object[] {
                        reference,
                        sFilePath,
                        iPieceNum,
                        sFileData,
                        sSessionID});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/PostPackage", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void PostPackage(string reference, int packageType, int iPieceNum, string sFileData, string sSessionID) {
            // Same upload shape as PostFile, but keyed by an integer package type instead of a
            // file path, so piece iPieceNum of the package travels as the string sFileData
            // together with the session id.
            this.Invoke("PostPackage", new object[] {
                        reference,
                        packageType,
                        iPieceNum,
                        sFileData,
                        sSessionID});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/GetFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string GetFile(string reference, string sFilePath, int iPieceNum, string sSessionID) {
            // Requests one piece of a file and sends no data, only the reference, path, piece
            // index and session id.
            object[] results = this.Invoke("GetFile", new object[] {
                        reference,
                        sFilePath,
                        iPieceNum,
                        sSessionID});
            // Invoke returns the reply values in an array whose first slot holds the method's
            // return value; a null reply value passes the string cast as null.
            return ((string)(results[0]));
        }

        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/GetFileInfo", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public FileTransfer.JALBERIOFileInfo GetFileInfo(string reference, string sFilePath) {
            // Sends only the reference and path, with no session id, unlike GetFileInfoAndPieces.
            object[] results = this.Invoke("GetFileInfo", new object[] {
                        reference,
                        sFilePath});
            // The reply is deserialized into the return type declared on this method, which is why
            // the cast of the first element to FileTransfer.JALBERIOFileInfo lines up.
            return ((FileTransfer.JALBERIOFileInfo)(results[0]));
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/GetFileInfoAndPieces", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public FileTransfer.JALBERIOFileInfo GetFileInfoAndPieces(string reference, string sFilePath, string sSessionID) {
            // Same lookup as GetFileInfo, except that the session id is sent too; the reply is
            // read the same way, from the first result element.
            object[] results = this.Invoke("GetFileInfoAndPieces", new object[] {
                        reference,
                        sFilePath,
                        sSessionID});
            return ((FileTransfer.JALBERIOFileInfo)(results[0]));
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/SetFileInfo", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void SetFileInfo(string reference, FileTransfer.JALBERIOFileInfo jcifiNewFileInfo) {
            // Sends a whole FileTransfer.JALBERIOFileInfo object, serialized into the request
            // body, and expects no reply value.
            this.Invoke("SetFileInfo", new object[] {
                        reference,
                        jcifiNewFileInfo});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/DoneWithTempFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void DoneWithTempFile(string reference, string sFilePath, bool bForWriting, bool bDeleteOriginal, string sSessionID) {
            // The two flags are sent as booleans alongside the path and session id; this proxy
            // gives them no meaning and only forwards them in declared order.
            this.Invoke("DoneWithTempFile", new object[] {
                        reference,
                        sFilePath,
                        bForWriting,
                        bDeleteOriginal,
                        sSessionID});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/FinalizeFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void FinalizeFile(string reference, string sFilePath, string sSessionID) {
            // Takes the same reference, path and session id as the piece calls, but no data and no
            // piece number.
            this.Invoke("FinalizeFile", new object[] {
                        reference,
                        sFilePath,
                        sSessionID});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/FinalizePackage", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void FinalizePackage(string reference, int packageType,  string sSessionID) {
            // Same argument shape as FinalizeFile, with the integer packageType in place of the
            // path.
            this.Invoke("FinalizePackage", new object[] {
                        reference,
                        packageType,
                        sSessionID});
        }

        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/CreateDir", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void CreateDir(string reference, string sDirPath) {
            // The directory and file management calls from here on carry no session id, only the
            // reference and their paths or names.
            this.Invoke("CreateDir", new object[] {
                        reference,
                        sDirPath});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/RenameFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void RenameFile(string reference, string sPathWithName, string sNewName, bool bCopy) {
            // bCopy is forwarded as a plain boolean; the client does nothing with it beyond
            // sending it.
            this.Invoke("RenameFile", new object[] {
                        reference,
                        sPathWithName,
                        sNewName,
                        bCopy});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/DeleteFile", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void DeleteFile(string reference, string sPathWithName) {
            // Sends the full path including the name; nothing is validated locally before the
            // request goes out.
            this.Invoke("DeleteFile", new object[] {
                        reference,
                        sPathWithName});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/Zip", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void Zip(string reference, string sZipFileName, string sBasePath) {
            // sZipFileName and sBasePath are sent unchanged; the client itself never touches the
            // local file system.
            this.Invoke("Zip", new object[] {
                        reference,
                        sZipFileName,
                        sBasePath});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/Unzip", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void Unzip(string reference, string sZipFileName, string sBasePath, bool bEmptyBasePathFirst, bool bDeleteZipWhenDone) {
            // Both booleans are only forwarded, so their places in the array must follow the
            // parameter list exactly. Swapping them would still serialize, but each value would be
            // sent under the other's name.
            this.Invoke("Unzip", new object[] {
                        reference,
                        sZipFileName,
                        sBasePath,
                        bEmptyBasePathFirst,
                        bDeleteZipWhenDone});
        }
        
        /// <remarks/>
        [FFIHeaderExtensionAttribute]
        [SoapHeaderAttribute("LoginResult")]
        [SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/UnzipPackage", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void UnzipPackage(string reference, int packageType) {
            // Takes only the reference and package type, with no session id, unlike PostPackage
            // and FinalizePackage.
            this.Invoke("UnzipPackage", new object[] {
                        reference,
                        packageType});
        }
    }
}
