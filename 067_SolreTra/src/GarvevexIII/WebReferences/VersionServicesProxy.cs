/*
 * Client proxy for a SOAP device web service on a given host that looks up a version list or
 * device details by a reference string. Each lookup has a blocking call and a Begin/End
 * asynchronous pair. The constructor sets the endpoint URL once. Each call then sends the
 * operation name and the reference, and casts the first element of the returned array to the typed
 * result. Warning 1591, which flags missing XML doc comments, is suppressed for the whole file.
 */
#pragma warning disable 1591

namespace SolreTra.GarvevexIII.WebReferences {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="DeviceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device")]
    internal class VersionServicesProxy : GarvevexSoapHttpClientProtocol {
        /// <summary>
        /// Chains with isSctUrl false, so this overload always targets the WS path.
        /// </summary>
        public VersionServicesProxy(string sHost) : this(sHost, false) {}

        public VersionServicesProxy(string sHost, bool isSctUrl = false) {
			// A null or empty host falls back to the local machine instead of producing a URL with
			// no host.
			if (string.IsNullOrEmpty(sHost)) {
				sHost = "localhost";
			}
            
			this.Url = string.Format(isSctUrl ? "http://{0}/GarvevexIII/Tool/DeviceServices/Device.asmx" : "http://{0}/GarvevexIII/WS/DeviceServices/Device.asmx", sHost);
        }
        
		/// <summary>
		/// Only this operation sends the LoginResult member as a SOAP header and carries the
		/// header-extension attribute.
		/// </summary>
		[SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
		[System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/GetVersio" +
            "ns", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.CoreXmlDatatypes.VersionList GetVersions(string reference) {
            return ((SolreTra.GarvevexIII.CoreXmlDatatypes.VersionList)(this.Invoke("GetVersions", new object[] {
                        reference})[0]));
        }
        
        /// <summary>
        /// Pass the returned IAsyncResult to EndGetVersions to obtain the list; userState is handed
        /// through to the callback.
        /// </summary>
        public System.IAsyncResult BeginGetVersions(string reference, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("GetVersions", new object[] {
                        reference}, userCallback, userState);
        }
        
        public SolreTra.GarvevexIII.CoreXmlDatatypes.VersionList EndGetVersions(System.IAsyncResult userContext) {
            return ((SolreTra.GarvevexIII.CoreXmlDatatypes.VersionList)(this.EndInvoke(userContext)[0]));
        }

		/// <summary>
		/// This operation has no SoapHeader attribute, so the LoginResult header is not sent with
		/// it.
		/// </summary>
		[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Platform/Device/GetDeviceD" +
			"etails", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Platform/Device", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
		public SolreTra.GarvevexIII.CoreXmlDatatypes.DeviceDetails GetDeviceDetails(string reference) {
			return ((SolreTra.GarvevexIII.CoreXmlDatatypes.DeviceDetails)(this.Invoke("GetDeviceDetails", new object[] {
						reference})[0]));
		}

		public System.IAsyncResult BeginGetDeviceDetails(string reference, System.AsyncCallback userCallback, object userState) {
			return this.BeginInvoke("GetDeviceDetails", new object[] {
						reference}, userCallback, userState);
		}

		public SolreTra.GarvevexIII.CoreXmlDatatypes.DeviceDetails EndGetDeviceDetails(System.IAsyncResult userContext) {
			return ((SolreTra.GarvevexIII.CoreXmlDatatypes.DeviceDetails)(this.EndInvoke(userContext)[0]));
		}
    }
}

#pragma warning restore 1591
