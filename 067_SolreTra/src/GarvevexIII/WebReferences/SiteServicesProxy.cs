/*
 * Client-side SOAP proxy for the site services endpoint, through which a device reports that it is
 * alive and can be unregistered. Most operations are thin blocking wrappers: they pack their
 * arguments into an object array for Invoke and read the reply array by position. The first
 * element is the returned XmlNode, and later elements fill the out parameters.
 * IAmLiveSetParametersWithFlags has two overloads. One makes the SOAP call with an int flag and
 * three out strings; the other converts a Flags value and gathers those strings into an ArrayList.
 * The ISiteServices form of UnregisterDevice that takes a FullyQualifiedReference throws instead
 * of calling the service.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Web.Services;
    using System.ComponentModel;
    using System;
    using System.Web.Services.Protocols;
    using SolreTra.Garvevex.SiteDirector.Models;

    using SolreTra.GarvevexIII.CoreXmlDatatypes;
    using SolreTra.GarvevexIII.Security.Radius;
    using SolreTra.GarvevexIII.SiteDirector;
    
    
    /// <remarks/>
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="SiteServicesWebServiceSoap", Namespace="SolreTra.GarvevexIII.SiteServices")]
    public sealed class SiteServicesProxy : GarvevexSoapHttpClientProtocol, SolreTra.GarvevexIII.SiteDirector.ISiteServicesExtention, SolreTra.GarvevexIII.SiteDirector.ISiteServices {
        
        /// <remarks/>
        public SiteServicesProxy() {
            // A local default, which callers can replace through Url before the first call.
            this.Url = "http://localhost/GarvevexIII/WS/SiteServices/SiteServices.asmx";
            // The standard client protocol counts Timeout in milliseconds, so calls here give up
            // after six seconds, far shorter than the thirty seconds set by the Storage proxy.
            this.Timeout = 6000;
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("SolreTra.GarvevexIII.SiteServices/UnregisterDevice", RequestNamespace="SolreTra.GarvevexIII.SiteServices", ResponseNamespace="SolreTra.GarvevexIII.SiteServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public void UnregisterDevice(string deviceReference) {
            // The reference string is sent as is; the operation is void, so no reply element is
            // read.
            this.Invoke("UnregisterDevice", new object[] {
                        deviceReference});
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("SolreTra.GarvevexIII.SiteServices/IAmLiveWithRequestModel", RequestNamespace="SolreTra.GarvevexIII.SiteServices", ResponseNamespace="SolreTra.GarvevexIII.SiteServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode IAmLiveWithRequestModel(IamAliveRequestModel requestModel, out SiteDirectorDetails siteDirectorDetails) {
            // Only the request model is sent; siteDirectorDetails is an out parameter, so it
            // arrives in the reply rather than going out.
            object[] results = this.Invoke("IAmLiveWithRequestModel", new object[] {
                        requestModel});
            // The second reply slot holds the out value, and it is assigned before the return
            // value is cast.
            siteDirectorDetails = ((SolreTra.Garvevex.SiteDirector.Models.SiteDirectorDetails)(results[1]));
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("SolreTra.GarvevexIII.SiteServices/IAmLiveSetParameters", RequestElementName="IAmLiveSetParameters", RequestNamespace="SolreTra.GarvevexIII.SiteServices", ResponseElementName="IAmLiveSetParametersResponse", ResponseNamespace="SolreTra.GarvevexIII.SiteServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute("IAmLiveSetParametersResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode IAmLiveSetParameters(string macAddress, string hostName, string ipAddress, string ipSubnetMask, string classId, string classVersion, nodeType type, string itemName, TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval, bool isLicensed) {
            // Eleven values are sent in declared order, including the nodeType and the two
            // TimeSpanWrapper intervals; RequestElementName and ResponseElementName fix the
            // element names used on the wire.
            object[] results = this.Invoke("IAmLiveSetParameters", new object[] {
                        macAddress,
                        hostName,
                        ipAddress,
                        ipSubnetMask,
                        classId,
                        classVersion,
                        type,
                        itemName,
                        checkInInterval,
                        deviceGoneInterval,
                        isLicensed});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.Xml.XmlNode IAmLiveSetParametersWithFlags(string macAddress, string hostName, string ipAddress, string ipSubnetMask, string classId, string classVersion, nodeType type, string itemName, SolreTra.GarvevexIII.SiteDirector.TimeSpanWrapper checkInInterval, SolreTra.GarvevexIII.SiteDirector.TimeSpanWrapper deviceGoneInterval, bool isLicensed, SolreTra.GarvevexIII.SiteDirector.Flags flags, out System.Collections.ArrayList outputParams) {
            // Created before the call, so on any normal return the caller gets a list object,
            // which stays empty unless site director details come back.
            outputParams = new System.Collections.ArrayList();
            string siteDirectorMac;
            string siteDirectorHostName;
            string siteDirectorIP;
            // The cast to int is required because the wire overload takes the flags as an int; the
            // three out strings receive reply elements 1 to 3.
            System.Xml.XmlNode ret = this.IAmLiveSetParametersWithFlags(macAddress, hostName, ipAddress, ipSubnetMask, classId, classVersion, type, itemName, checkInInterval, deviceGoneInterval, isLicensed, ((int)(flags)), out siteDirectorMac, out siteDirectorHostName, out siteDirectorIP);
            // Only an empty MAC leaves the list empty. A null MAC is not equal to string.Empty, so
            // it still adds three entries. When entries are added, they sit in the order MAC, host
            // name, IP at indexes 0, 1 and 2.
            if ((siteDirectorMac != string.Empty)) {
                outputParams.Add(siteDirectorMac);
                outputParams.Add(siteDirectorHostName);
                outputParams.Add(siteDirectorIP);
            }
            return ret;
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("SolreTra.GarvevexIII.SiteServices/IAmLiveSetParametersWithFlags", RequestNamespace="SolreTra.GarvevexIII.SiteServices", ResponseNamespace="SolreTra.GarvevexIII.SiteServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode IAmLiveSetParametersWithFlags(string macAddress, string hostName, string ipAddress, string ipSubnetMask, string classId, string classVersion, nodeType type, string itemName, TimeSpanWrapper checkInInterval, TimeSpanWrapper deviceGoneInterval, bool isLicensed, int flags, out string siteDirectorMac, out string siteDirectorHostName, out string siteDirectorIP) {
            // Twelve values go out with flags last; the three site director strings are out
            // parameters, so they are not part of this array.
            object[] results = this.Invoke("IAmLiveSetParametersWithFlags", new object[] {
                        macAddress,
                        hostName,
                        ipAddress,
                        ipSubnetMask,
                        classId,
                        classVersion,
                        type,
                        itemName,
                        checkInInterval,
                        deviceGoneInterval,
                        isLicensed,
                        flags});
            // Reply slots 1, 2 and 3 map to MAC, host name and IP in that order; changing this
            // mapping would change what the wrapper overload puts in its list.
            siteDirectorMac = ((string)(results[1]));
            siteDirectorHostName = ((string)(results[2]));
            siteDirectorIP = ((string)(results[3]));
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.WebMethodAttribute(MessageName="IAmLive1")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("SolreTra.GarvevexIII.SiteServices/IAmLive", RequestElementName="IAmLive", RequestNamespace="SolreTra.GarvevexIII.SiteServices", ResponseElementName="IAmLiveResponse", ResponseNamespace="SolreTra.GarvevexIII.SiteServices", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute("IAmLiveResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode IAmLive(string macAddress, bool flag, out System.DateTime siteDateTime) {
            // Invoke is given the MessageName IAmLive1 from the WebMethod attribute rather than
            // the C# method name, while RequestElementName keeps the element on the wire as
            // IAmLive.
            object[] results = this.Invoke("IAmLive1", new object[] {
                        macAddress,
                        flag});
            // The DateTime out value is unboxed from the second reply slot.
            siteDateTime = ((System.DateTime)(results[1]));
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// This is an explicit implementation, so it is reached only through an ISiteServices
        /// reference. Those callers get NotSupportedException; unregistering goes through the
        /// string overload.
        /// </summary>
        void ISiteServices.UnregisterDevice(FullyQualifiedReference reference) {
            throw new NotSupportedException();
        }
    }
}
