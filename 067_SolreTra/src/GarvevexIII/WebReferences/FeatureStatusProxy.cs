namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Diagnostics.CodeAnalysis;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.1432")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="FeatureStatusSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/")]
    public class FeatureStatusProxy : GarvevexSoapHttpClientProtocol {
        private System.Threading.SendOrPostCallback GetFeatureStatusOperationCompleted;

        public FeatureStatusProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/Security/FeatureStatus.asmx";
        }


        public event GetFeatureStatusCompletedEventHandler GetFeatureStatusCompleted;

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetFeatureStatus", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public long GetFeatureStatus() {
            object[] results = this.Invoke("GetFeatureStatus", new object[0]);
            return ((long)(results[0]));
        }
        
        public System.IAsyncResult BeginGetFeatureStatus(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetFeatureStatus", new object[0], callback, asyncState);
        }
        
        public long EndGetFeatureStatus(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((long)(results[0]));
        }
        
        public void GetFeatureStatusAsync() {
            this.GetFeatureStatusAsync(null);
        }
        
        public void GetFeatureStatusAsync(object userState) {
            if ((this.GetFeatureStatusOperationCompleted == null)) {
                this.GetFeatureStatusOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetFeatureStatusOperationCompleted);
            }
            this.InvokeAsync("GetFeatureStatus", new object[0], this.GetFeatureStatusOperationCompleted, userState);
        }
        
        private void OnGetFeatureStatusOperationCompleted(object arg) {
            if ((this.GetFeatureStatusCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetFeatureStatusCompleted(this, new GetFeatureStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
    }
}
