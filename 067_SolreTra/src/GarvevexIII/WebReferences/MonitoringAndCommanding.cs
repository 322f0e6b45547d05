/*
 * Wraps one SOAP endpoint in a client proxy. Each synchronous method puts its arguments into an
 * object array in declaration order and hands them to the inherited Invoke under the web method's
 * name. It then casts the first element of the returned array to the declared result type. The
 * Begin/End pairs do the same through BeginInvoke and EndInvoke, so a caller starts a request with
 * a Begin method and passes the IAsyncResult it got to the matching End method to get the result
 * or the exception. Header values travel in instance members rather than parameters: whatever
 * ArchiveValue, LoginResult, sigHeader or annHeader hold when a call starts is what gets sent for
 * the methods that name them.
 */
namespace SolreTra.GarvevexIII.WebReferences
{
/// <summary>
/// The binding name and namespace tie the methods below to one WSDL binding, and the service has to
/// declare the same pair. The DesignerCategory setting makes Visual Studio open the file as code
/// instead of in a designer.
/// </summary>
[System.ComponentModel.DesignerCategory("code")]
[System.Web.Services.WebServiceBinding(Name = "MonitoringAndCommandingSoap", Namespace = MonitoringAndCommanding.ServiceNamespace)]
public class MonitoringAndCommanding : GarvevexSoapHttpClientProtocol
{
/// <summary>
/// Every SOAPAction below is this namespace plus "/" plus the method name, and it is also the
/// namespace of the request and response elements, so changing it changes every message on the
/// wire.
/// </summary>
private const string ServiceNamespace = "http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding";

/// <summary>
/// Each method whose attributes name ArchiveValue serializes the value held here as a request
/// header. An assigned value stays in place and goes with later calls until the caller replaces it.
/// </summary>
public SolreTra.GarvevexIII.WebServices.Archive ArchiveValue;
/// <summary>
/// Attached only to WritePropertyMultiple and SendCommand, the two methods that name annHeader;
/// every other call leaves it out even when it is set.
/// </summary>
public Annotation annHeader;
/// <summary>
/// Like annHeader, this goes out only with WritePropertyMultiple and SendCommand.
/// </summary>
public SolreTra.GarvevexIII.AuditTrails.Signature sigHeader;
 public MonitoringAndCommanding(string hostname, bool isSctUrl)
 {
  // The flag picks one of two paths on the same host, and only the segment after GarvevexIII
  // differs: Tool when true, WS when false.
  if (isSctUrl)
  {
   this.Url = string.Format("http://{0}/GarvevexIII/Tool/Item/MonitoringAndCommanding.asmx", hostname);
  }
  else
  {
   this.Url = string.Format("http://{0}/GarvevexIII/WS/Item/MonitoringAndCommanding.asmx", hostname);
  }
 }


 /// <summary>
 /// Chains to the main constructor with isSctUrl false, so it always targets the WS path on the
 /// given host.
 /// </summary>
 public MonitoringAndCommanding(string hostname) : this(hostname, false) {}


 public MonitoringAndCommanding() : this("localhost", false) {}


 /// <summary>
 /// Each SoapHeaderAttribute names a member whose current value goes into the request envelope.
 /// With Literal use and Wrapped style, the arguments become child elements of a GetNavViewList
 /// element in the service namespace, named after the parameters. Renaming reference or
 /// inputWrapper therefore changes the XML the server receives.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetNavViewList", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public SolreTra.GarvevexIII.WebServices.Interfaces.NavigationView[] GetNavViewList(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.GetNavViewListInputWrapper inputWrapper){return (SolreTra.GarvevexIII.WebServices.Interfaces.NavigationView[])Invoke("GetNavViewList", new object[] { reference, inputWrapper })[0];}


 /// <summary>
 /// BeginInvoke looks up the synchronous method by the name it is given and reuses its parameter
 /// list, so this array must keep GetNavViewList's order. userState comes back on the IAsyncResult
 /// so a callback can tell requests apart.
 /// </summary>
 public System.IAsyncResult BeginGetNavViewList(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.GetNavViewListInputWrapper inputWrapper, System.AsyncCallback userCallback, object userState){return BeginInvoke("GetNavViewList", new object[] { reference, inputWrapper }, userCallback, userState);}


 /// <summary>
 /// Waits for the response if the request has not finished yet, then returns element 0, which holds
 /// the web method's return value.
 /// </summary>
 public SolreTra.GarvevexIII.WebServices.Interfaces.NavigationView[] EndGetNavViewList(System.IAsyncResult userContext){return (SolreTra.GarvevexIII.WebServices.Interfaces.NavigationView[])EndInvoke(userContext)[0];}


 /// <summary>
 /// Unlike most methods here, this one and the three after it carry no FFIHeaderExtension
 /// attribute, but they still send ArchiveValue and LoginResult. The ushort reply is returned
 /// without any check, so callers must interpret it.
 /// </summary>
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/OrganizeAllItemsTree", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort OrganizeAllItemsTree(string reference, ushort property, System.Xml.XmlNode fileContent){return (ushort)Invoke("OrganizeAllItemsTree", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// Same argument shape as OrganizeAllItemsTree: reference, a ushort property and an XML fragment.
 /// Only the operation name the server dispatches on differs.
 /// </summary>
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/ImportIntegration", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort ImportIntegration(string reference, ushort property, System.Xml.XmlNode fileContent){return (ushort)Invoke("ImportIntegration", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// fileContent goes into the request as literal XML, so it must be a node that serializes as
 /// well-formed markup; nothing here inspects it.
 /// </summary>
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/AddResourceFileExtensionXml", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort AddResourceFileExtensionXml(string reference, ushort property, System.Xml.XmlNode fileContent){return (ushort)Invoke("AddResourceFileExtensionXml", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// Again only the SOAPAction and the wrapper element name set this call apart from the three
 /// before it.
 /// </summary>
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/CreateUpdateUserView", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort CreateUpdateUserView(string reference, ushort property, System.Xml.XmlNode fileContent){return (ushort)Invoke("CreateUpdateUserView", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// Sends the content as an XML node under the given reference and property; ReadFileXml below
 /// fetches the same kind of node back.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/WriteFileXml", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort WriteFileXml(string reference, ushort property, System.Xml.XmlNode fileContent){return (ushort)Invoke("WriteFileXml", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// The array order must match WriteFileXml's parameters: reference, property, fileContent.
 /// </summary>
 public System.IAsyncResult BeginWriteFileXml(string reference, ushort property, System.Xml.XmlNode fileContent, System.AsyncCallback userCallback, object userState){return BeginInvoke("WriteFileXml", new object[] { reference, property, fileContent }, userCallback, userState);}


 /// <summary>
 /// Returns the ushort from the WriteFileXml response.
 /// </summary>
 public ushort EndWriteFileXml(System.IAsyncResult userContext){return (ushort)EndInvoke(userContext)[0];}


 /// <summary>
 /// Sends no content, only the reference and property; the returned node is taken from the response
 /// body.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/ReadFileXml", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode ReadFileXml(string reference, ushort property){return (System.Xml.XmlNode)Invoke("ReadFileXml", new object[] { reference, property })[0];}


 /// <summary>
 /// Same two arguments as ReadFileXml, in the same order.
 /// </summary>
 public System.IAsyncResult BeginReadFileXml(string reference, ushort property, System.AsyncCallback userCallback, object userState){return BeginInvoke("ReadFileXml", new object[] { reference, property }, userCallback, userState);}


 /// <summary>
 /// Returns element 0 of the ReadFileXml response as an XmlNode.
 /// </summary>
 public System.Xml.XmlNode EndReadFileXml(System.IAsyncResult userContext){return (System.Xml.XmlNode)EndInvoke(userContext)[0];}


 /// <summary>
 /// Unlike WriteFileXml, the content here is a string, so it is written as escaped text inside its
 /// element rather than as child markup.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/WriteFileString", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort WriteFileString(string reference, ushort property, string fileContent){return (ushort)Invoke("WriteFileString", new object[] { reference, property, fileContent })[0];}


 /// <summary>
 /// Finish this call with EndWriteFileString.
 /// </summary>
 public System.IAsyncResult BeginWriteFileString(string reference, ushort property, string fileContent, System.AsyncCallback userCallback, object userState){return BeginInvoke("WriteFileString", new object[] { reference, property, fileContent }, userCallback, userState);}


 /// <summary>
 /// Adds classid and fileExtension after the WriteFileString arguments, and the five values are
 /// sent in exactly this order.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/WriteFileStringAdvanced", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort WriteFileStringAdvanced(string reference, ushort property, string fileContent, ushort classid, string fileExtension){return (ushort)Invoke("WriteFileStringAdvanced", new object[] { reference, property, fileContent, classid, fileExtension })[0];}


 /// <summary>
 /// Finish this call with EndWriteFileString as well.
 /// </summary>
 public System.IAsyncResult BeginWriteFileStringAdvanced(string reference, ushort property, string fileContent, ushort classid, string fileExtension, System.AsyncCallback userCallback, object userState){return BeginInvoke("WriteFileStringAdvanced", new object[] { reference, property, fileContent, classid, fileExtension }, userCallback, userState);}


 /// <summary>
 /// Serves both BeginWriteFileString and BeginWriteFileStringAdvanced. EndInvoke takes the
 /// operation from the IAsyncResult, and both operations return a ushort.
 /// </summary>
 public ushort EndWriteFileString(System.IAsyncResult userContext){return (ushort)EndInvoke(userContext)[0];}


 /// <summary>
 /// Takes the property as a raw ushort.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/ReadFileString", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public string ReadFileString(string reference, ushort property){return (string)Invoke("ReadFileString", new object[] { reference, property })[0];}


 /// <summary>
 /// Takes a ClassAttr value where the synchronous ReadFileString takes a ushort, and casts it
 /// because the service parameter is a ushort. The server receives the enum's numeric value.
 /// </summary>
 public System.IAsyncResult BeginReadFileString(string reference, SolreTra.GarvevexIII.Constants.ClassAttr property, System.AsyncCallback userCallback, object userState){return BeginInvoke("ReadFileString", new object[] { reference, (ushort)property }, userCallback, userState);}


 /// <summary>
 /// Returns the string from the ReadFileString response.
 /// </summary>
 public string EndReadFileString(System.IAsyncResult userContext){return (string)EndInvoke(userContext)[0];}


 /// <summary>
 /// Request and result are typed objects that the XML serializer maps to and from the wrapped
 /// elements.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/ReadPropertyMultiple", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyMultipleResult ReadPropertyMultiple(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyInput readRequest){return (SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyMultipleResult)Invoke("ReadPropertyMultiple", new object[] { reference, readRequest })[0];}


 /// <summary>
 /// Same argument order as ReadPropertyMultiple.
 /// </summary>
 public System.IAsyncResult BeginReadPropertyMultiple(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyInput readRequest, System.AsyncCallback userCallback, object userState){return BeginInvoke("ReadPropertyMultiple", new object[] { reference, readRequest }, userCallback, userState);}


 /// <summary>
 /// Returns the typed ReadPropertyMultipleResult from the response.
 /// </summary>
 public SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyMultipleResult EndReadPropertyMultiple(System.IAsyncResult userContext){return (SolreTra.GarvevexIII.WebServices.Interfaces.ReadPropertyMultipleResult)EndInvoke(userContext)[0];}


 /// <summary>
 /// Along with SendCommand, this is the only operation that also sends sigHeader and annHeader, so
 /// set those before calling when the server needs them. writeRequest is raw XML, while the read
 /// side uses the typed ReadPropertyInput.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("annHeader")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/WritePropertyMultiple", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public SolreTra.GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult WritePropertyMultiple(string reference, System.Xml.XmlNode writeRequest){return (SolreTra.GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult)Invoke("WritePropertyMultiple", new object[] { reference, writeRequest })[0];}


 /// <summary>
 /// Carries the same two arguments as WritePropertyMultiple; the headers are read from the fields
 /// when the request is built.
 /// </summary>
 public System.IAsyncResult BeginWritePropertyMultiple(string reference, System.Xml.XmlNode writeRequest, System.AsyncCallback userCallback, object userState){return BeginInvoke("WritePropertyMultiple", new object[] { reference, writeRequest }, userCallback, userState);}


 /// <summary>
 /// Returns the typed WritePropertyMultipleResult from the response.
 /// </summary>
 public SolreTra.GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult EndWritePropertyMultiple(System.IAsyncResult userContext){return (SolreTra.GarvevexIII.WebServices.Interfaces.WritePropertyMultipleResult)EndInvoke(userContext)[0];}


 /// <summary>
 /// Sends the same four headers as WritePropertyMultiple; both the command and the reply are
 /// untyped XML nodes.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("annHeader")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/SendCommand", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode SendCommand(string reference, System.Xml.XmlNode commandRequest){return (System.Xml.XmlNode)Invoke("SendCommand", new object[] { reference, commandRequest })[0];}


 /// <summary>
 /// Same argument order as SendCommand.
 /// </summary>
 public System.IAsyncResult BeginSendCommand(string reference, System.Xml.XmlNode commandRequest, System.AsyncCallback userCallback, object userState){return BeginInvoke("SendCommand", new object[] { reference, commandRequest }, userCallback, userState);}


 /// <summary>
 /// Returns the XML node from the SendCommand response.
 /// </summary>
 public System.Xml.XmlNode EndSendCommand(System.IAsyncResult userContext){return (System.Xml.XmlNode)EndInvoke(userContext)[0];}


 /// <summary>
 /// Like GetViewList, WriteFile, GetReport and the dormant-account calls, this is offered only in
 /// synchronous form, so it blocks the calling thread until the response arrives.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetView", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode GetView(string reference, int viewId, bool editMode, bool useDictionary){return (System.Xml.XmlNode)Invoke("GetView", new object[] { reference, viewId, editMode, useDictionary })[0];}


 /// <summary>
 /// The four flags are sent in this order as separate boolean elements, so swapping two arguments
 /// of the same type compiles but changes the request.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetViewList", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode GetViewList(string reference, bool activeViewsOnly, bool returnDefaultView, bool editMode, bool useDictionary){return (System.Xml.XmlNode)Invoke("GetViewList", new object[] { reference, activeViewsOnly, returnDefaultView, editMode, useDictionary })[0];}


 /// <summary>
 /// The XML serializer writes viewType as the enum member's name, not its number, so the server
 /// must know the same member names.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetNavView", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode GetNavView(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion){return (System.Xml.XmlNode)Invoke("GetNavView", new object[] { reference, viewType, viewId, recursiveDepth, includeExtensions, classId, classVersion })[0];}


 /// <summary>
 /// This overload fixes viewType to NavigationViewType.Hardware and forwards to the full overload.
 /// The synchronous GetNavView has no such default, so its callers must pass a type.
 /// </summary>
 public System.IAsyncResult BeginGetNavView(string reference, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion, System.AsyncCallback userCallback, object userState){return BeginGetNavView(reference, SolreTra.GarvevexIII.WebServices.Interfaces.NavigationViewType.Hardware, viewId, recursiveDepth, includeExtensions, classId, classVersion, userCallback, userState);}


 /// <summary>
 /// Array order must match GetNavView's seven parameters.
 /// </summary>
 public System.IAsyncResult BeginGetNavView(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion, System.AsyncCallback userCallback, object userState){return BeginInvoke("GetNavView", new object[] { reference, viewType, viewId, recursiveDepth, includeExtensions, classId, classVersion }, userCallback, userState);}


 /// <summary>
 /// Returns the XML node from the GetNavView response.
 /// </summary>
 public System.Xml.XmlNode EndGetNavView(System.IAsyncResult userContext){return (System.Xml.XmlNode)EndInvoke(userContext)[0];}


 /// <summary>
 /// The encoded and zipped flags only tell the server how fileContent was prepared. Nothing here
 /// encodes or compresses it, so the caller must make the string match the flags.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("ArchiveValue")]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/WriteFile", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public ushort WriteFile(string reference, ushort property, string fileContent, bool encoded, bool zipped){return (ushort)Invoke("WriteFile", new object[] { reference, property, fileContent, encoded, zipped })[0];}


 /// <summary>
 /// From here down, every method sends only LoginResult and not ArchiveValue.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetReport", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode GetReport(string reference, SolreTra.GarvevexIII.WebServices.Interfaces.ReportInputWrapper inputWrapper){return (System.Xml.XmlNode)Invoke("GetReport", new object[] { reference, inputWrapper })[0];}


 /// <summary>
 /// The three dormant-account calls share only the requestId Guid that the caller supplies. This
 /// class neither creates that value nor enforces any order among the calls.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/GetDormantUserAccountReport", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public bool GetDormantUserAccountReport(string references, System.Guid requestId){return (bool)Invoke("GetDormantUserAccountReport", new object[] { references, requestId })[0];}


 /// <summary>
 /// Sends the requestId alone, with no reference, and returns the server's XML for it.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/FetchDormantUserAccountData", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public System.Xml.XmlNode FetchDormantUserAccountData(System.Guid requestId){return (System.Xml.XmlNode)Invoke("FetchDormantUserAccountData", new object[] { requestId })[0];}


 /// <summary>
 /// Takes the same requestId and returns the server's boolean.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/SetFetchComplete", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public bool SetFetchComplete(System.Guid requestId){return (bool)Invoke("SetFetchComplete", new object[] { requestId })[0];}


 /// <summary>
 /// Returns the server's answer as a bool cast from element 0.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/CanAddBACnetDevice", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public bool CanAddBACnetDevice(string reference){return (bool)Invoke("CanAddBACnetDevice", new object[] { reference })[0];}


 /// <summary>
 /// Returns nothing, so Invoke's result array is discarded, but a SOAP fault from the server still
 /// surfaces as an exception thrown by Invoke.
 /// </summary>
 [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute]
 [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
 [System.Web.Services.Protocols.SoapDocumentMethod(ServiceNamespace + "/UserViewUpdate", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
 public void UserViewUpdate(string reference){Invoke("UserViewUpdate", new object[] { reference });}


 /// <summary>
 /// Asynchronous form of CanAddBACnetDevice; its place after UserViewUpdate does not matter, since
 /// the operation is chosen by name.
 /// </summary>
 public System.IAsyncResult BeginCanAddBACnetDevice(string reference, System.AsyncCallback userCallback, object userState){return BeginInvoke("CanAddBACnetDevice", new object[] { reference }, userCallback, userState);}


 /// <summary>
 /// Waits for the response if needed and returns the bool from element 0.
 /// </summary>
 public bool EndCanAddBACnetDevice(System.IAsyncResult userContext){return (bool)EndInvoke(userContext)[0];}
}
}
