using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.GarvevexIII.WebReferences;
using Trace = SolreTra.Garvevex.DataAccess.Trace;

namespace SolreTra.GarvevexIII.DataAccessSupport
{
	/// <summary>
	/// Class that encapsulates remote operations (via a web service).
	/// </summary>
	internal class DataAccessRemote
    {
        #region Passthru File Variables
        private SecureMonitoringAndCommanding wsGenItem;
        private SupervisorList supervisorList = null;
        private bool usePassthruFile = false;
        private bool checkPasswordUpdate = false;

        //The time of day, one hour before midnight when the update of our intra computer credentials normally happens.
        private const int ONE_HOUR_BEFORE_MIDNIGHT = 22;

        private DateTime currentPassthruFileDateTime;

        private const string PASSTHRU_XML_FILE_NAME = "passthru.xml";

        private TimeService wsTime;
        private DateTime localTimeOnHost;

        #endregion Variables

        private const Int32 NAV_VIEW_ALL_ID = 52;

        #region Core Services Operations
        /// <summary>
        /// This method performs a "Read" operation on a remote supervisor.  It assumes all of the external validation has been done by the
        /// user.  This is an interface method that will be consumed by the VAKs.
        /// </summary>
        /// <param name="referenceArray">The reference array.</param>
        /// <param name="propertyArray">The property array.</param>
        /// <exception cref="System.Exception"></exception>
        internal string ReadAttributes(Object referenceArray, Object propertyArray)
        {
            string retVal = "";
            if (!WebReferencesInitialized())
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
            }
            try
            {
                String[] refs = (string[])referenceArray;
                // Each reference pairs with the property list at the same index. props must be at
                // least as long as refs, and an empty refs array fails at refs[0].
                ushort[][] props = (ushort[][])propertyArray;

                // If there is only one reference and it is a batch property request, we must optimize downstream via MSTP
                ReadPropertyInput input = new ReadPropertyInput();
                input.useDictionary = false;
                input.items = new ReadPropertyInfo[refs.GetLength(0)];
                for (int i = 0; i < refs.GetLength(0); i++)
                {
                    input.items[i] = new ReadPropertyInfo { reference=refs[i], propertyList=props[i] };
                }


                // The ReadPropertyMultiple call is routed by the first reference only, even when
                // several references are passed. For a first segment such as "$x", the route
                // becomes "<device>/$MSTP"; for all other cases it is the part before the first
                // '/'.
                String[] tempsplit = refs[0].Split( '/');
                string tempCheck = tempsplit[0];

                if (tempsplit.Length > 1)
                {
                    //So you have something like a good mac format lets check if its a virtual mac....
                    if (tempsplit[1].StartsWith("$"))
                    {
                        //We are virtual just going to put back together before the /$ 
                        tempCheck += "/$MSTP";


                    }
                }

                ReadPropertyMultipleResult result = wsGenItem.ReadPropertyMultiple(tempCheck, input);

				// internal error from a Garvevex ReadPropertyRequest
                XmlNode node = result.items[0];
                // Only the first result item is checked. When it is an error, the return value is
                // the literal string "error" and the full result is written to the trace only.
                if (node.Name == "error")
                {                    
                    retVal = node.Name;
                    Trace.WriteLine(TraceLevel.Verbose, "Read Error: " + SolreTra.Garvevex.DataAccess.Util.Utility.SerializeToString(result.items), "DataAccessRemote", "ReadAttributes");
                }
				// valid response from a Garvevex ReadPropertyRequest
				else
				{
					// Cross Domain Service Support: 
					// Strip out surrounding array info that sometimes is emmitted in this mode and just return the inner xml
					retVal = SolreTra.Garvevex.DataAccess.Util.Utility.ReadInnerXml(SolreTra.Garvevex.DataAccess.Util.Utility.SerializeToString(new Items() { items = result.items }, typeof(Items)));
				}
            }
            catch (Exception e)
            {
                ProcessException(e);
            }
            return retVal;
        }

        /// <summary>
        /// Writes to several attributes on a remote supervisor
        /// </summary>
        /// <param name="refIn">reference array</param>
        /// <param name="writePropXmlStr">array of values to write</param>
        /// <returns>string containing XML represenation of the result</returns>
        internal string WriteAttributes(Object refIn, Object writePropXmlStr)
        {
            if (!WebReferencesInitialized())
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
            }
            try
            {
                string refString = (string)refIn;

                WritePropertyMultipleResult writePropResult = wsGenItem.WritePropertyMultiple(refString, XmlCarrierNode.CreateCarrierNode((string)writePropXmlStr));

                string resultXml = "<WritePropertyMultipleResult>";
                if (writePropResult.FailedObject != null)
                    resultXml += "<FailedObject>" + writePropResult.FailedObject + "</FailedObject>";
                else
                    resultXml += "<FailedObject></FailedObject>";

                resultXml += "<StatusCode>" + writePropResult.StatusCode.ToString() + "</StatusCode>";
                resultXml += "<FailedProperty>" + writePropResult.FailedProperty.ToString() + "</FailedProperty>";
                resultXml += "<FailedIndex>" + writePropResult.FailedIndex.ToString() + "</FailedIndex>";

                resultXml += "</WritePropertyMultipleResult>";

                return resultXml;
            }
            catch (Exception e)
            {
                ProcessException(e);
            }
            return "";
        }

        /// <summary>
        /// Sends a command to a remote supervisor using an extended timeout
        /// </summary>
        /// <param name="refIn">reference</param>
        /// <param name="commandXmlStr">command to send</param>
        /// <returns>string containing XML represenation of the result</returns>
        internal string SendCommand_GetControllerInfo(Object refIn, Object commandXmlStr)
        {
            if (!WebReferencesInitialized())
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
            }
            try
            {
                string refString = (string)refIn;

                // The 35-second timeout applies to this call alone. If SendCommand throws, the
                // restore below is skipped and the longer timeout stays on wsGenItem.
                int origTimeout = wsGenItem.Timeout;
                wsGenItem.Timeout = 35 * 1000;  //35 seconds

                XmlNode xmlResult = wsGenItem.SendCommand(refString, XmlCarrierNode.CreateCarrierNode((string)commandXmlStr));

                wsGenItem.Timeout = origTimeout;

                return xmlResult.OuterXml;
            }
            catch (Exception e)
            {
                ProcessException(e);
            }
            return "";
        }

        /// <summary>
        /// This function sends any core services command to a remote supervisor.
        /// </summary>
        /// <param name="refIn"></param>
        /// <param name="commandXmlStr"></param>
        /// <returns></returns>
        /// <exception cref="System.Exception"></exception>
        internal string SendCommand(Object refIn, Object commandXmlStr)
        {
            // In passthru-file mode the file is checked before every command, so a rewritten file
            // or a day change on the host takes effect without logging in again.
            if (!WebReferencesInitialized() || usePassthruFile)
            {
                this.InitializeWebReferencesFromFile();

                if (!WebReferencesInitialized())
                {
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
                }
            }

            try
            {
                String refString = (String)refIn;
                return wsGenItem.SendCommand(refString, XmlCarrierNode.CreateCarrierNode((String)commandXmlStr)).OuterXml;
            }
            catch (Exception e)
            {
                ProcessException(e);
            }
            return "";
        }

        #endregion Core Services Operations

        /// <summary>
        /// Check to see if the passthru file exists, if it does check to see if we have already read it, if
        /// the references are not null and the file exists and has not been modified (read from disk) then we
        /// do not have to do anything and can reuse our already created web references to the supervisor.  
        /// Otherwise the file is new or being updated and we need to read it and establish our web references
        /// to the supervisor.
        /// </summary>
        private void InitializeWebReferencesFromFile()
        {
            string fileName;

            if(Environment.GetEnvironmentVariable("PUBLIC") == null)
                fileName = System.Environment.SystemDirectory + "\\" + PASSTHRU_XML_FILE_NAME;
            else
                fileName = System.Environment.GetEnvironmentVariable("PUBLIC") + "\\" + PASSTHRU_XML_FILE_NAME;

            FileInfo fileInfo = new FileInfo(fileName);

            if (!fileInfo.Exists)
            {
                usePassthruFile = false;
                return;
            }

            if (wsGenItem != null && wsGenItem.LoginResult != null && (usePassthruFile) && (currentPassthruFileDateTime == fileInfo.LastWriteTime))
            {
                // Cached path: the file's last-write time still equals the one recorded at load,
                // so the existing references are reused. When the last load happened at or after
                // hour 22 on the host, the credentials are re-derived here if the host's day has
                // since changed.
                if(checkPasswordUpdate)
                    this.UpdateIntracomputerLoginResult(wsTime, localTimeOnHost);
                return;
            }
            FileStream fStream = null;

            try
            {
                XmlDocument document = new XmlDocument();
                fStream = fileInfo.OpenRead();
                document.Load(fStream);

                // Refresh before taking LastWriteTime so that the stored stamp is the one seen
                // after the read. The cached-path test compares against this value, and any later
                // write to the file forces a reload.
                fileInfo.Refresh();
                currentPassthruFileDateTime = fileInfo.LastWriteTime;

                XmlNodeList nodes = document.SelectNodes("passthru");

                string deviceAddress = string.Empty;
                string userId = null;
                string userName = null;

                // Both proxies are replaced before any field is parsed. A file that yields no
                // login leaves wsGenItem with a null LoginResult, so WebReferencesInitialized
                // stays false and usePassthruFile is cleared below.
                wsGenItem = new SecureMonitoringAndCommanding();
                wsTime = new TimeService();

                nodes = document.SelectNodes("//deviceaddress");

                if (nodes.Count > 0 && nodes[0].FirstChild != null)
                {
                    deviceAddress = nodes[0].FirstChild.Value.ToString();

                    string[] addressComponents = deviceAddress.Split(new char[] { ':' });
                    deviceAddress = addressComponents[0];

                    int temp;
                    if (addressComponents.Length == 2 && Int32.TryParse(addressComponents[1], out temp))
                    {
                        wsGenItem.Port = temp;
                    }

                    if (deviceAddress.Split(new Char[] { '.' }).GetLength(0) < 3)
                    {
                        deviceAddress = string.Empty;
                    }
                    else
                    {
                        wsGenItem.Hostname = deviceAddress;
                    }
                }

                // Maybe we don't have an IP address (or if we do it is invalid)
                if (deviceAddress == string.Empty)
                {
                    // Get the hostname from the devicename string
                    nodes = document.SelectNodes("//devicename");

                    if (nodes.Count > 0)
                    {
                        string deviceName = nodes[0].FirstChild.Value.ToString();
                        
						// If devicename cannot be parsed as a FullyQualifiedReference, the whole
						// string is used as the host name.
						try
                        {
                            FullyQualifiedReference tmpRef = new FullyQualifiedReference(deviceName);
                            wsGenItem.Hostname = tmpRef.DeviceHostname;
                        }
                        catch
                        {
							// DASH-21156 - In case we get a site name vs domain name.
							// In this case, just use the complete device name as the hostname
							wsGenItem.Hostname = deviceName;
                        }
                    }
                }

                // The time service shares the host and port chosen for wsGenItem. It must be set
                // up before the security token step, because that step queries the host's local
                // time.
                UriBuilder builder = new UriBuilder(wsTime.Url);
                builder.Host = wsGenItem.Hostname;
                builder.Port = wsGenItem.Port;

                wsTime.Url = builder.ToString();

                nodes = document.SelectNodes("//userid");

                if (nodes.Count > 0)
                {
                    userId = nodes[0].FirstChild.Value.ToString();
                }

                nodes = document.SelectNodes("//username");

                if (nodes.Count > 0)
                {
                    userName = nodes[0].FirstChild.Value.ToString();
                }

                nodes = document.SelectNodes("//securityToken");

                if (nodes.Count > 0)
                {
                    XmlNode tokenElement = nodes[0];

                    // The token is a element
                    if (tokenElement.FirstChild.Attributes["ID"] != null)
                    {
                        // We don't generate IntraComputer logon credentials when we are off-system
                        if (string.Compare(tokenElement.FirstChild.Attributes["ID"].Value, "Intrasite", true) != 0)
                        {
                            this.localTimeOnHost = GetDestinationTime(wsTime);
                            // From hour 22 onward the derived password may roll over at the next
                            // midnight. The flag makes the cached path re-check the host's date on
                            // later calls.
                            if (this.localTimeOnHost.Hour >= ONE_HOUR_BEFORE_MIDNIGHT)
                                this.checkPasswordUpdate = true;
                            wsGenItem.LoginResult = GetIntracomputerLoginResult(this.localTimeOnHost);
                        }
                        else
                        {
                            wsGenItem.LoginResult = new LoginResult(userName, Int32.Parse(userId), tokenElement);
                        }
                    }
                }

                if (wsGenItem.LoginResult == null)
                {
                    usePassthruFile = false;
                }
                else
                {
                    usePassthruFile = true;
                }
            }
            catch (Exception e)
            {
                usePassthruFile = false;
                ProcessException(e);
            }
            finally
            {
                if (fStream != null)
                    fStream.Close();
            }
        }

        private LoginResult GetIntracomputerLoginResult(DateTime localTimeOnHost)
        {
            // The password is generated from the host's local time and then hashed. Host and
            // client must therefore agree on that time, which is why the host's clock is used
            // rather than the local one.
            string intraPassword = SecurityUtils.HashString(SecurityUtils.GenerateNewIntraPassword(localTimeOnHost));

            string nonceXml;
            // The login proxy is pointed at the same host and port as wsGenItem. Its public key
            // response becomes the nonce used to build the login header.
            using(LoginService ws = new LoginService())
            {
                UriBuilder builder = new UriBuilder(ws.Url);
                builder.Host = wsGenItem.Hostname;
                builder.Port = wsGenItem.Port;
                ws.Url = builder.ToString();
                nonceXml = ws.GetPublicKey().OuterXml;
            }
            
            XmlNode node = SecurityUtils.ConstructLogInXmlHeader(nonceXml, IntraComputerSecurity.IntraComputerUserName, intraPassword);
            return new LoginResult(IntraComputerSecurity.IntraComputerUserName, -1, node);
        }

        private void UpdateIntracomputerLoginResult(TimeService wsTime, DateTime localTimeOnHost)
        {
            DateTime newTime = GetDestinationTime(wsTime);

            // Only a change of calendar day triggers new credentials. Once regenerated,
            // checkPasswordUpdate is cleared, so later calls skip this check. The assignment to
            // localTimeOnHost only changes the parameter, not the field.
            if (newTime.Day != localTimeOnHost.Day)
            {
                localTimeOnHost = newTime;
                this.checkPasswordUpdate = false;
                wsGenItem.LoginResult = GetIntracomputerLoginResult(localTimeOnHost);
            }
        }

        private DateTime GetDestinationTime(TimeService wsTime)
        {
            TimeStamp stamp = wsTime.GetCurrentTime();
            return wsTime.ConvertUtcToLocal(stamp.FormattedUtcDateTime);
        }

        #region Login Operations

        /// <summary>
        /// This function provides a way to login to a remote supervisor using an Ethernet connection.  This information
        /// is used to do discovery and communication after logging in.  Since, unlike ARC156, MS/TP is a live connection,
        /// that means the connection might drop after a period of inactivity.  In this case, the blind WS would need to
        /// reauthenticate.  
        /// </summary>
        /// <param name="passthruHost">The name of the supervisor machine.</param>
        /// <param name="passthruPort">The name of the network port on the supervisor machine.</param>
        /// <param name="passthruUser">The user name to login with.</param>
        /// <param name="password">The password to login with (already hashed)</param>
        /// <exception cref="System.Exception"></exception>
        internal void PassthruLogin(String passthruHost, String passthruPort, String passthruUser, String password, LoginScheme scheme)
        {
            // Missing host, user or password is reported as an expired password, not as a missing
            // host.
            if (string.IsNullOrEmpty(passthruHost) || string.IsNullOrEmpty(passthruUser) || string.IsNullOrEmpty(password))
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_PASSWORD_EXPIRED.AsNumericString()));
            }
            this.wsGenItem = new SecureMonitoringAndCommanding();
            this.wsGenItem.Hostname = passthruHost;
            this.wsGenItem.Scheme = scheme;

            if (!String.IsNullOrEmpty(passthruPort))
            {
                // A port that is not numeric throws here, outside the try block, so it is not
                // mapped by ProcessException.
                wsGenItem.Port = int.Parse(passthruPort);
            }

            try
            {
                Trace.WriteLine(TraceLevel.Verbose, String.Format("SecureMonitoringAndCommanding.Login: host={0} port={1} scheme={2}", passthruHost, wsGenItem.Port, scheme), "DataAccessRemote", "PassthruLogin");
                wsGenItem.Login(passthruUser, password);
            }
            catch (Exception e)
            {
                // A failed login leaves no proxy, so every later call reports host not found until
                // the next successful login.
                wsGenItem = null;
                ProcessException(e);
            }
        }

        internal string GetSupervisorList(String passthruHost, String passthruPort, String passthruUser, String password, LoginScheme scheme)
        {
            PassthruLogin(passthruHost, passthruPort, passthruUser, password, scheme);

            // The list is cached. GetSupervisorTrunkList can only find supervisors from the most
            // recent call to this method.
            supervisorList = GetAllSupervisors();

            return supervisorList.Serialize();
        }

        internal string GetSupervisorList()
        {
            if (!WebReferencesInitialized())
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
            }
            supervisorList = GetAllSupervisors();
            return supervisorList.Serialize();
        }

        internal string GetSupervisorTrunkList(String supervisorRef)
        {
            if (!WebReferencesInitialized())
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString()));
            }

            if (!String.IsNullOrEmpty(supervisorRef))
            {
                if (supervisorList == null)
                {
                    // Asking for trunks before any supervisor list was fetched is reported as a
                    // generic error.
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString()));
                }
                foreach (var supervisor in supervisorList.Supervisors)
                {
                    if (supervisor.Reference.Equals(supervisorRef))
                    {
                        // Trunks are rebuilt from scratch on each request, so repeated calls do
                        // not add duplicates.
                        supervisor.Trunks.Clear();
                        PopulateSupervisorTrunks(supervisor);

                        SupervisorList tmpList = new SupervisorList();
                        tmpList.AddSupervisor(supervisor);

                        return tmpList.Serialize();
                    }
                }
            }

            // Reached for an empty reference, or for one that is not in the cached list.
            throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString()));
        }
        #endregion Login operations

        #region PrivateHelpers

        private bool WebReferencesInitialized()
        {
            return wsGenItem != null && wsGenItem.LoginResult != null;
        }

        /// <summary>
        /// When communication with a service fails, a SOAPEXception MUST be generated. 
        /// Therefore, you can not monitor WebException exceptions for communications 
        /// failure as you might in a non-SOAP (raw) Web Service application. 
        /// Typically, the detail block of the SOAPException contains an exception object 
        /// that can be examined; otherwise, you need borrow trouble at the Traces. 
        /// Here, I sink to the latter. With output like the following:
        /// System.Net.WebException: The server did not respond within a timeout period. at 
        /// System.Runtime.Remoting.Channels.Http.HttpWebChannelReader.FillBuffer() at 
        /// System.Runtime.Remoting.Channels.Http.HttpWebChannelReader.ReadNoLock() at 
        /// System.Runtime.Remoting.Channels.Http.HttpWebChannelReader.Read(Byte[] b, 
        /// Int32 offset, Int32 count) at 
        /// System.Runtime.Remoting.Channels.Http.WebResponseStream.Read(Byte[] buffer, 
        /// Int32 offset, Int32 size) at 
        /// System.Runtime.Remoting.Channels.Http.ServerProcessing.ProcessCore(Stream& 
        /// inputStream, WebHeaderCollection responseHeaders, Stream& responseStream, 
        /// String& contentType) at 
        /// System.Runtime.Remoting.Channels.Http.ServerProcessing.ProcessMessage(String 
        /// verb, String requestURI, String version, WebHeaderCollection requestHeaders, 
        /// Stream inputStream, WebHeaderCollection& responseHeaders, Stream& 
        /// responseStream, String& contentType, IMessage& responseMessage) at 
        /// System.Runtime.Remoting.Channels.Http.HttpClientSink.DoRequest(String 
        /// requestVerb, IMessage requestMessage, ITransportHeaders requestHeaders, 
        /// Stream requestStream, ITransportHeaders& responseHeaders, Stream& 
        /// responseStream) at 
        /// System.Runtime.Remoting.Channels.Http.HttpClientTransportSink.ProcessMessage
        /// (IMessage msg, ITransportHeaders requestHeaders, Stream requestStream, 
        /// ITransportHeaders& responseHeaders, Stream& responseStream) at 
        /// System.Runtime.Remoting.Channels.BaseTransportSink.ProcessMessage(IMessage 
        /// msg, ITransportHeaders requestHeaders, Stream requestStream, 
        /// ITransportHeaders& responseHeaders, Stream& responseStream)
        /// </summary>
        /// <param name="e"></param>
        /// <exception cref="System.Exception"></exception>
        internal static void ProcessException(Exception e)
        {
            Trace.WriteLine(TraceLevel.Verbose, "Exception in WS Request :: " + e.ToString(), "DataAccessRemote", "ProcessException");

            // ProcessException never returns; every path throws. Callers' code after it runs only
            // when the compiler requires a return value.
            if (e is SoapException)
            {
                int err = -1;
                // A SOAP fault whose detail text parses to the host-not-found status is reported
                // as host not found. Any other number falls through to the text checks below.
                if ((((SoapException)e).Detail != null) && (!string.IsNullOrEmpty(((SoapException)e).Detail.InnerText)) && (Int32.TryParse(((SoapException)e).Detail.InnerText, out err)) && (err == (Int32)Status.STATUS_HOST_NOT_FOUND))
                {
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString(), e));
                }
                if (string.Compare(e.Message, "invalid credentials", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_PASSWORD_EXPIRED.AsNumericString(), e));
                }
                // These checks match text anywhere in the full exception string, including the
                // stack trace, and the comparison is case sensitive.
                if (e.ToString().Contains("password"))
                {
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_PASSWORD_EXPIRED.AsNumericString(), e));
                }
                if (e.ToString().Contains("Invalid session"))
                {
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_PASSWORD_EXPIRED.AsNumericString(), e));
                }
            }
            else if (e is WebException)
            {
                // Only name resolution, connect and timeout failures count as host not found.
                // Other web failures reach the generic error at the end.
                var status = ((System.Net.WebException)e).Status;
                switch(status)
                {
                case WebExceptionStatus.NameResolutionFailure:
                case WebExceptionStatus.ConnectFailure:
                case WebExceptionStatus.Timeout:
                    throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_HOST_NOT_FOUND.AsNumericString(), e));
                }
            }
            else // (e is Exception)
            {
                // A plain exception is rethrown carrying its inner message when one exists,
                // otherwise its own message, in place of a status number.
                throw new Exception("ETHERNET_PASSTHRU", new Exception(e.InnerException != null ? e.InnerException.Message : e.Message, e));
            }
            throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString(), e));
        }

        /// <summary>
        /// This determines if the reference is trying to connect to the local host or called fromt the office passthru.
        /// </summary>
        /// <remarks>
        /// To be host offline, you need:
        /// 1 Exception with "password" in the exception text
        /// 2. Reference points to the device we are trying to login to.
        /// </remarks>
        /// <param name="e"></param>
        /// <param name="reference"></param>
        /// <returns></returns>
        private bool IsHostOfflineException(Exception e, string reference)
        {
            // Offline means either a SOAP fault mentioning "password", or a reference equal to the
            // connected host name. Only these cases rethrow; any other failure marks the
            // supervisor offline.
            if ((e is SoapException) && (e.ToString().Contains("password")))
            {
                return true;
            }

            return reference.Equals(wsGenItem.Hostname);
        }

        private SupervisorList GetAllSupervisors()
        {
            SupervisorList supList = new SupervisorList();
            XmlNode navigationViewNode = null;
            try
            {
                // The hierarchy is read from the root with depth 1. Only nodes of type "device" or
                // "server" become supervisors.
                navigationViewNode = SolreTra.Garvevex.DataAccess.Util.Utility.SerializeToXmlNode(wsGenItem.GetNavView("", NavigationViewType.Hierarchy, (UInt16)NAV_VIEW_ALL_ID, 1, false, -1, "") , typeof(navView));
            }
            catch (Exception e)
            {
                ProcessException(e);
            }
            if (navigationViewNode == null)
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString(), new Exception("Error in GetNavViewResponse.  Error: navigation view is null")));
            }

            NameTable nt = new NameTable();
            nt.Add(navigationViewNode.NamespaceURI);
            XmlNamespaceManager nm = new XmlNamespaceManager(nt);
            nm.AddNamespace("secure", navigationViewNode.NamespaceURI);

            XmlNodeList nodes = navigationViewNode.SelectNodes("secure:error", nm);

            if (nodes == null)
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString(), new Exception("Error In GetNavViewResponse.  Error: Null")));
            }
            else if (nodes.Count > 0)
            {
                // This assumes the error element carries a "code" attribute.
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString(), new Exception("Error In GetNavViewResponse.  Error::" + nodes[0].Attributes["code"].Value)));
            }

            nodes = navigationViewNode.SelectNodes("//secure:node", nm);

            if (nodes != null)
            {
                foreach (XmlNode node in nodes)
                {
                    if (node.Attributes != null && node.Attributes["type"] != null)
                    {
                        if (node.Attributes["type"].Value == "device" || node.Attributes["type"].Value == "server")
                        {
                            supList.AddSupervisor(node.Attributes["reference"].Value, node.Attributes["itemName"].Value);
                        }
                    }
                }
            }

            return supList;
        }

        private static readonly string TRUNK_NUMBER_ATTR_STR = SolreTra.Garvevex.DataAccess.ClassExtensions.DictionaryEnumHelper.AsNumericString(SolreTra.GarvevexIII.Constants.ClassAttr.AT_TRUNK_NUMBER);
        private static readonly string NETWORK_ADDRESS_ATTR_STR = SolreTra.Garvevex.DataAccess.ClassExtensions.DictionaryEnumHelper.AsNumericString(SolreTra.GarvevexIII.Constants.ClassAttr.AT_NETWORK_ADDRESS);

        private void PopulateSupervisorTrunks(Supervisor super)
        {
            XmlNode navigationViewNode = null;

            try
            {
                navigationViewNode = SolreTra.Garvevex.DataAccess.Util.Utility.SerializeToXmlNode(wsGenItem.GetNavView(super.Reference, NavigationViewType.Hierarchy, (UInt16)NAV_VIEW_ALL_ID, 1, false, -1, string.Empty), typeof(navView));
            }
            catch (Exception e)
            {
                if (IsHostOfflineException(e, super.Reference))
                {
                    // Host OFFLINE are 100% unsupported.
                    // The FoundationPassthruService derived class explitely dismisses GetSupervisorTrunkList() in this case.
                    ProcessException(e);
                }
                else
                {
                    super.Online = false;
                    return;
                }
            }

            if (navigationViewNode == null)
            {
                throw new Exception("ETHERNET_PASSTHRU", new Exception(Status.STATUS_ERROR.AsNumericString(), new Exception("Error in GetNavViewResponse.  Error: navigation view is null")));
            }

            NameTable nt = new NameTable();
            nt.Add(navigationViewNode.NamespaceURI);
            XmlNamespaceManager nm = new XmlNamespaceManager(nt);
            nm.AddNamespace("secure", navigationViewNode.NamespaceURI);

            // The supervisor is set online only after its navigation view has been read.
            super.Online = true;

            // Add the FC BUS nodes
            // each FC BUS represents a trunk
            XmlNodeList nodes = navigationViewNode.SelectNodes("//secure:node", nm);

            // Add the Applications Trunk - 250

            // Obtain the reference to Application Trunk
			string appTrunkReference = null;

            foreach (XmlNode node in nodes)
            {
                // Trunks that contain devices are of type "integration"
                if (node.Attributes["type"] != null && node.Attributes["type"].Value == "integration")
                {
                    // Add network to the supervisors trunk list.
                    // When we look at a specific trunk, we will add the network and the devices on that network.
                    super.AddTrunk(node.Attributes["reference"].Value, node.Attributes["itemName"].Value, node.Attributes["classid"].Value);
                }

                // The node labelled "Programming" with the applications class id becomes the
                // applications trunk. It is added last and gets the fixed number 250 rather than
                // values read from the device.
                if (node.Attributes["label"] != null && node.Attributes["label"].Value == "Programming" 
                    && node.Attributes["classid"] != null && node.Attributes["classid"].Value == SolreTra.Garvevex.DataAccess.ClassExtensions.DictionaryEnumHelper.AsNumericString(SolreTra.GarvevexIII.Constants.ClassId.APPLICATIONS))
                {
                    appTrunkReference = node.Attributes["reference"].Value;
                }
            }

			// Previously we could bail out here if we had no direct descendant FCBs but
			// since this is navView12, we might have embedded FCBs (typical of master/sub systems)
			// so we have to continue...

            if (super.Trunks.Any()) // If we take this branch, we have at least one field bus trunk.
            {
                // Read the network address (NetId) and trunk number (TrunkId) attributes from each trunk.
                ReadPropertyInput input = new ReadPropertyInput();
                ReadPropertyInfo[] infoList = new ReadPropertyInfo[super.Trunks.Count];
                ushort[] attributes = new ushort[] { ClassAttr.AT_TRUNK_NUMBER.AsUShort(), ClassAttr.AT_NETWORK_ADDRESS.AsUShort() };

                int counter = 0;

                foreach (var trunk in super.Trunks)
                {
                    // One request carries both attributes for every trunk, so a single round trip
                    // fills NetId and TrunkId for all of them. The read is routed through the
                    // supervisor.
                    infoList[counter++] = new ReadPropertyInfo(trunk.Reference, attributes);
                }

                try
                {
                    input.items = infoList;

                    ReadPropertyMultipleResult result = wsGenItem.ReadPropertyMultiple(super.Reference, input);

                    foreach (XmlNode node in result.items)
                    {
                        // Make sure that there wasn't a read error                    
                        if (node.Name != "error")
                        {
                            // Trunk in list of trunks returned from WS.
                            foreach (var trunk in super.Trunks)
                            {
                                // This list contains the list of trunks returned from the WS with the values about them.
                                if (node.Attributes["ref"].Value == trunk.Reference)
                                {
                                    // Child nodes contain the value values we need for this trunk.
                                    var childNodes = node.SelectNodes("//secure:property", nm);
                                    foreach (XmlNode childNode in childNodes)
                                    {
                                        // Check to make sure we are out of the error return node.
                                        if (childNode.FirstChild.Name != "error")
                                        {
                                            // Determine which attribute has been returned.
                                            string attrIdValue = childNode.Attributes["id"].Value;

                                            // Network address return.
                                            if (attrIdValue == NETWORK_ADDRESS_ATTR_STR)
                                            {
                                                trunk.NetId = childNode.InnerText;
                                            }
                                            // Trunk Number return
                                            else if (attrIdValue == TRUNK_NUMBER_ATTR_STR)
                                            {
                                                trunk.TrunkId = childNode.InnerText;
                                            }
                                        }
                                    }
                                    // Break out of the reference inintialization if both have been set.
                                    break;
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    if (IsHostOfflineException(e, super.Reference))
                    {
                        // Host OFFLINE are 100% unsupported.
                        // The FoundationPassthruService derived class explitely dismisses GetSupervisorTrunkList() in this case.
                        ProcessException(e);
                    }
                    else
                    {
                        super.Online = false;
                        return;
                    }
                }
            }

			// Only display this virtual "Applications" trunk if there are locally defined logic devices.
			if (appTrunkReference != null)
			{
				super.AddApplicationsTrunk(appTrunkReference);
			}
        }

        #endregion PrivateHelpers
    }

    /// <summary>
    /// This class contains information about one FC-Bus trunk.  
    /// </summary>
    internal class FieldTrunk
    {
        private String reference;
        private String userName;
        /// <summary>
        /// "0" is the value kept when the read fails or returns no value.
        /// </summary>
        private String netId = "0";
        private String trunkId = "0";
        private String classId;

        internal FieldTrunk(String refIn, String userNameIn, String classIdIn)
        {
            reference = refIn;
            userName = userNameIn;
            classId = classIdIn;
        }

        internal String Reference
        {
            get { return reference; }
            set { reference = value; }
        }
        internal String UserName
        {
            get { return userName; }
            set { userName = value; }
        }
        internal String NetId
        {
            get { return netId; }
            set { netId = value; }
        }
        internal String TrunkId
        {
            get { return trunkId; }
            set { trunkId = value; }
        }


        internal string ClassId
        {
            get { return classId; }
            set { classId = value; }
        }
    }

    /// <summary>
    /// Convenience for the return values of ReadPropertyMultiple supported in this release.
    /// </summary>
    public class Items
    {
        [XmlArrayItem("item")]
        public XmlNode[] items;
    }

    internal class Supervisor
    {
        private String reference;
        private String userName;
        private List<FieldTrunk> trunkNodes;

        /// <summary>
        /// This is the fixed trunk number given to the virtual applications trunk; it is never read
        /// from the device.
        /// </summary>
        public const int ApplicationsTrunkNumber = 250;

        /// <summary>
        /// Starts as online. It is changed only by PopulateSupervisorTrunks.
        /// </summary>
        private bool online = true;

        internal Supervisor(String refIn, String userNameIn)
        {
            trunkNodes = new List<FieldTrunk>();
            reference = refIn;
            userName = userNameIn;
        }

        internal void AddTrunk(String reference, String userName, String classId)
        {
            trunkNodes.Add(new FieldTrunk(reference, userName, classId));
        }

        internal void AddApplicationsTrunk(String reference)
        {
            FieldTrunk t = new FieldTrunk(reference, String.Empty, SolreTra.Garvevex.DataAccess.ClassExtensions.DictionaryEnumHelper.AsNumericString(ClassId.APPLICATIONS));
            t.TrunkId = ApplicationsTrunkNumber.ToString();
            trunkNodes.Add(t);
        }

        internal String Reference
        {
            get { return reference; }
            set { reference = value; }
        }
        internal String UserName
        {
            get { return userName; }
            set { userName = value; }
        }

        internal List<FieldTrunk> Trunks
        {
            get { return trunkNodes; }
        }

        internal bool Online
        {
            get { return online; }
            set { online = value; }
        }
    }
}
