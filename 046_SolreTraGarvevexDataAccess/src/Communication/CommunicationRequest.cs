/*
 * Routes each incoming request to a handler chosen by its function id and returns either that
 * handler's result or a StatusResult that carries an error code. Execute first fetches the service
 * adapter from the shared ConnectionAgent singleton. Unless a connection is already open, it
 * rejects every function except a small set, and it then switches on the id. Device commands are
 * sent through ConnectionAgent, and the replies are turned into status codes by
 * ProcessCommandResponse. Exceptions thrown by adapter calls go to
 * HandleExceptionFromServiceAdaptor, which turns passthru-shaped failures into status codes and
 * rethrows all others. The supervisor-list branches open a temporary Ethernet connection when none
 * exists and close it again in a finally block.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Synchronization.Validation;
using System.Xml;
using SolreTra.Garvevex.DataAccess.Util;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.Security;
using SolreTra.Garvevex.DataAccess.Synchronization.Common;
using SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using System.Security.Cryptography.X509Certificates;

namespace SolreTra.Garvevex.DataAccess.Communication
{
    /// <summary>
    /// Callers pass RequestArgs to Execute, and the function id in those args selects the branch.
    /// The command-code constants below are the numeric ids that SendCommand sends to the connected
    /// device.
    /// </summary>
    internal class CommunicationRequest : IRequest
    {
        ///<summary>
		/// Connect network command
		///</summary>
		internal const int ConnectNetwork = 167;

		///<summary>
		/// Disconnect network command
		///</summary>
		internal const int DisconnectNetwork = 168;
		
		///<summary>
		/// Get connection status command
		///</summary>
		internal const int ConnectionStatus = 213;
        
        internal static readonly ushort CCT_GET_CONTROLLER_INFORMATION = 678;

        ///<summary>
        /// Retrieve certificate from cert issuer command
        ///</summary>
		internal const int ProvideBacNetScCertificate = 686;

        /// <summary>
        /// Start device discovery command
        /// </summary>
        private const int CCT_START_DEVICE_DISCOVERY = 671;

        /// <summary>
        /// Cancels the device discovery process
        /// </summary>
        private const int CCT_CANCEL_DEVICE_DISCOVERY = 672;

        /// <summary>
        /// Gets the discovered device list
        /// </summary>
        private const int CCT_GET_DISCOVERED_LIST = 673;

        /// <summary>
        /// Minimum expected parameters received via bootPassthruRequest
        /// </summary>
        private const int MinEthernetConnectWithLoginParms = 9;

        /// <summary>
        /// Execute overwrites this field at the start of every call. The supervisor-list branches
        /// replace it again after opening a temporary connection, and the login branch casts it to
        /// WSAdapter.
        /// </summary>
        private IServiceAdapter serviceAdapterInstance = null;
        
		/// <param name="args"> Argument list specific to the call</param>
		/// <returns> Result object type specific to the call</returns>
		public object Execute(RequestArgs args)
		{
            //See if communications port must be opened
		    serviceAdapterInstance = ConnectionAgent.Instance.GetServiceAdaptor();
			// While disconnected, only connect, disconnect, status, login-connect, the two
			// supervisor lists, the CAF device list and the certificate lookup may proceed. For
			// example, GetControllerInfo with no connection returns MS_STATUS_NOT_CONNECTED with
			// FailedObject set to args.Reference, and the device is never contacted.
			if (!ConnectionAgent.Instance.IsConnected && !((args.FunctionId == FunctionId.Connect)
				|| (args.FunctionId == FunctionId.Disconnect) || (args.FunctionId == FunctionId.GetConnectionStatus)
				|| (args.FunctionId == FunctionId.ConnectToEthernetWithLogin) 
				|| (args.FunctionId == FunctionId.GetSupervisorList) || (args.FunctionId == FunctionId.GetSupervisorListNew)
				|| (args.FunctionId == FunctionId.GetDeviceList) ||
			    (args.FunctionId == FunctionId.GetBACnetSCOperationalCertificates))) 
			{
				return new StatusResult 
				{
					FailedObject = args.Reference,
					Code = Status.MS_STATUS_NOT_CONNECTED,
					Note = "Not Connected"
				};
			}
			switch (args.FunctionId)
			{
				case FunctionId.Connect:
					// Parameters[0] must be a Command, because the cast throws
					// InvalidCastException for any other type.
					return Connect((Command)args.Parameters[0]);

				case FunctionId.Disconnect:
					return Disconnect();
                    
				case FunctionId.GetConnectionStatus:
					return ConnectionAgent.Instance.GetConnectionStatus();
                    
                case FunctionId.GetDeviceList:
                    return GetDeviceList(args.Parameters);

                case FunctionId.GetDownloadActions:
					return GetDownloadActions(args.Parameters);
                    
				case FunctionId.GetControllerInfo:
                    try
                    {
						// Exceptions that are not passthru-shaped are rethrown by the handler and
						// leave Execute.
						return GetControllerInfo(args.Parameters);
					}
					catch (Exception e)
					{
                         return HandleExceptionFromServiceAdaptor(e);
					}
                    
                case FunctionId.StartDeviceDiscovery:
                    // The status starts as completed, so on connection types other than Ethernet,
                    // ZigBee and BACnet IP the state query is skipped and discovery is started
                    // directly.
                    DiscoveryStatus status = DiscoveryStatus.DiscoveryCompleted;
                    try
                    {
                        if (CommunicationType.ETHERNET == ConnectionAgent.Instance.ConnectionType ||
                        CommunicationType.ZIGBEE == ConnectionAgent.Instance.ConnectionType ||
                        CommunicationType.BACNETIP == ConnectionAgent.Instance.ConnectionType)
                        {
                            try
                            {
                                // Asks the device for its discovered list and reads the ElementId
                                // of the first parameter's value as the discovery state. Any
                                // failure, such as a send error, an empty reply or a failed cast,
                                // is treated as aborted, so a new discovery is still started.
                                status = (DiscoveryStatus)(((CustomSerializableGarvevexEnum)(ConnectionAgent.Instance.SendCommand(ConnectionAgent.Instance.DeviceReferenceName, CCT_GET_DISCOVERED_LIST).Parameters[0].Value)).ElementId);
                            }
                            catch (Exception)
                            {
                                status = SolreTra.Garvevex.DataAccess.Synchronization.Common.DiscoveryStatus.DiscoveryAborted;
                            }
                        }

                        // A new discovery is started only when none is running. Otherwise
                        // MS_DEVICE_DISCOVERY_IN_PROGRESS is returned and no start command is
                        // sent.
                        if (status != DiscoveryStatus.DiscoveryInProgress)
                        {
                            Command startDeviceDiscoveryResponse = ConnectionAgent.Instance.SendCommand(ConnectionAgent.Instance.DeviceReferenceName, CCT_START_DEVICE_DISCOVERY);
                            return ProcessCommandResponse(startDeviceDiscoveryResponse);
                        }

                        return new StatusResult() { Code = Status.MS_DEVICE_DISCOVERY_IN_PROGRESS};
                    }
                    catch (Exception e)
                    {
                        return HandleExceptionFromServiceAdaptor(e);
                    }

                case FunctionId.CancelDeviceDiscovery:
                    try
                    {
                        Command cancelDeviceDiscoveryResponse = ConnectionAgent.Instance.SendCommand(ConnectionAgent.Instance.DeviceReferenceName, CCT_CANCEL_DEVICE_DISCOVERY);
                        return ProcessCommandResponse(cancelDeviceDiscoveryResponse);
                    }
                    catch (Exception e)
                    {
						return HandleExceptionFromServiceAdaptor(e);
                    }

                case FunctionId.GetDiscoveredList:
                    try
                    {
                        // The raw reply Command is returned here instead of being turned into a
                        // StatusResult.
                        return ConnectionAgent.Instance.SendCommand(ConnectionAgent.Instance.DeviceReferenceName, CCT_GET_DISCOVERED_LIST);
                    }
                    catch (Exception e)
                    {
						return HandleExceptionFromServiceAdaptor(e);
                    }

                case FunctionId.GetSupervisorList:
                    // If nothing is connected, a temporary Ethernet connection is opened just for
                    // this call. The finally block below disconnects only that temporary
                    // connection.
                    bool openedSupervisorConnection = !ConnectionAgent.Instance.IsConnected;
                    if (openedSupervisorConnection)
                    {
                        //Client will send ETHERNET_BUS for both local and remote ip connections
                        //Default with ETHERNET since WS API only support ETHERNET
                        ConnectionAgent.Instance.Connect(CreateConnectCommand(1));
                        // The adapter captured at the top of Execute predates this connection, so
                        // it is fetched again before the WSAdapter type check.
                        serviceAdapterInstance = ConnectionAgent.Instance.GetServiceAdaptor();
                    }
                    if (serviceAdapterInstance is WSAdapter)
                    {
                        try
                        {
                            string ip = (string)args.Parameters[0];
                            string uid = (string)args.Parameters[1];
                            string pas = (string)args.Parameters[2];
                            string protocol = (string)args.Parameters[3];
                            LoginScheme scheme = LoginScheme.Undefined;
                            // An optional fifth parameter chooses the login scheme: true gives
                            // Local and false gives Domain. If the parameter is missing or is not
                            // a bool, the scheme stays Undefined.
                            if (args.Parameters.Length > 4)
                            {
                                if (args.Parameters[4] is bool)
                                {
                                    scheme = (bool)args.Parameters[4] ? LoginScheme.Local : LoginScheme.Domain;
                                }
                            }

                            // The user id is not checked. If the address, password or protocol is
                            // empty, the parameterless overload is used instead.
                            if (!string.IsNullOrEmpty(ip) && !string.IsNullOrEmpty(pas) && !string.IsNullOrEmpty(protocol))
                            {
                                return ((WSAdapter)serviceAdapterInstance).GetSupervisorList(ip, uid, pas, protocol, scheme);
                            }
                            else
                            {
                                return ((WSAdapter)serviceAdapterInstance).GetSupervisorList();
                            }
                        }
                        catch (Exception e)
                        {
                            return HandleExceptionFromServiceAdaptor(e);
                        }
                        finally
                        {
                            // The finally block runs after the return value has been computed, so
                            // the temporary connection is closed only once the list has been
                            // fetched.
                            if (openedSupervisorConnection)
                            {
                                ConnectionAgent.Instance.Disconnect();
                            }
                        }
                    }
                    else
                    {
                        return new StatusResult(Status.E_DownloadToBindNotSupported, "GetSupervisorList is only supported in NxE Passthru mode");
                    }
                case FunctionId.GetSupervisorListNew:
                    // Follows the same temporary-connection pattern as GetSupervisorList, but
                    // takes only an address parameter and asks for the trunk list.
                    bool openedSupervisorConnectionNew = !ConnectionAgent.Instance.IsConnected;
                    if (openedSupervisorConnectionNew)
                    {
                        //Client will send ETHERNET_BUS for both local and remote ip connections
                        //Default with ETHERNET since WS API only support ETHERNET
                        ConnectionAgent.Instance.Connect(CreateConnectCommand(1));
                        serviceAdapterInstance = ConnectionAgent.Instance.GetServiceAdaptor();
                    }
                    if (serviceAdapterInstance is WSAdapter)
                    {
                        try
                        {
                            string ipaddress = (string)args.Parameters[0];
                            return ((WSAdapter)serviceAdapterInstance).GetSupervisorTrunkList(ipaddress);
                        }
                        catch (Exception e)
                        {
                            return HandleExceptionFromServiceAdaptor(e);
                        }
                        finally
                        {
                            if (openedSupervisorConnectionNew)
                            {
                                ConnectionAgent.Instance.Disconnect();
                            }
                        }
                    }
                    else
                    {
                        //Reject call unless Passthru mode
                        return new StatusResult(Status.E_DownloadToBindNotSupported, "GetSupervisorListNew is only supported in NxE Passthru mode");
                    }
                case FunctionId.ConnectToEthernetWithLogin:
                    //Perform passthru login before connecting
                    CommandParameter[] cmdParams = ((Command)args.Parameters[0]).Parameters;
                    // The login data sits at fixed positions in the connect command: address at
                    // index 5, domain at 6, user name at 7 and password at 8. At least nine
                    // parameters are therefore required.
                    AgentAssert.CheckCondition(cmdParams.Length >= MinEthernetConnectWithLoginParms,
                        "Insufficient parameters received from Client", 0);
                    String addr = cmdParams[5].Value.ToString();
                    String pdom = cmdParams[6].Value.ToString();
                    String uname = cmdParams[7].Value.ToString();
                    String passw = cmdParams[8].Value.ToString();

                    // The field was set at the start of Execute. It is fetched again here only if
                    // that call returned null.
                    if (serviceAdapterInstance == null)
                    {
                        serviceAdapterInstance = ConnectionAgent.Instance.GetServiceAdaptor();
                    }
                    
                    // The cast to WSAdapter sits inside the try block. If the adapter is of
                    // another type, the InvalidCastException is traced like a login failure, and
                    // the connect below still runs.
                    try
                    {
                        //If this webservice call were to fail, there would be no point in attemping connection
                        ((WSAdapter)serviceAdapterInstance).PerformPassthruLogin(uname, passw, addr, pdom);
                    }
                    catch (Exception e)
                    {
                        //Webservice status codes encoded in exception: ETHERNET_PASSTHRU : InvalidRemLogonDomainFormat
                        //Add trace but allow flow to continue edge cases: 
                        //1)Access & Security disabled on supervisor:  
                        //2)Supervisor may be NxE30 or higher and may not support/need Passthru
                        Trace.WriteLine(TraceLevel.Verbose, 
                            string.Format("Exception occurred from {0} call: {1}","PerformPassthruLogin",e), 
                            MethodBase.GetCurrentMethod().DeclaringType.Name, "ConnectToEthernetWithLogin");
                    }

                    //Now  connect
                    return Connect((Command)args.Parameters[0]);

                case FunctionId.GetApplicationIncompatibilities:
                    // BACnet IP on the FC bus is refused before the compatibility agent is
                    // consulted.
                    if(ConnectionAgent.Instance.ConnectionType == CommunicationType.BACNETIP &&
                        ConnectionAgent.Instance.BusType == BusType.FC)
                    {
                        return new StatusResult(Status.E_NotSupportedByFirmware, "This function is not supported by BACnet IP on the FC Bus");
                    }
                    // Parameters[0] must be a GarvevexListOf of device ids, and the shared
                    // LoadCompatibilityAgent instance does the comparison.
                    GarvevexListOf deviceIds = (GarvevexListOf)args.Parameters[0];
                    LoadCompatibilityAgent compatibilityAgent = LoadCompatibilityAgent.Instance;
                    return compatibilityAgent.GetApplicationIncompatibilities(deviceIds);

                case FunctionId.GetBACnetSCOperationalCertificates:
                    return GetOperationalCertificates();
            }
            // Only ids that no case handles reach this point. They are logged as errors and
            // returned with a note naming both the id and this class.
            String noteValue = "The function id: " + args.FunctionId + " is unknown to " +
			MethodBase.GetCurrentMethod().DeclaringType.Name + ".";
			StatusResult statusResult = new StatusResult
			{
				FailedObject = args.Reference,
				Code = Status.MS_ACCORD_READWRITE_PROTOCOL_NOT_SUPPORTED,
				Note = noteValue
			};
			Trace.WriteLine(TraceLevel.Error, noteValue, MethodBase.GetCurrentMethod().DeclaringType.Name, "Execute");
			return statusResult;
		}

        /// <summary>
        /// Request to connect to a device
        /// </summary>
		/// <param name="connectParam"> Connect Parameters object</param>
		/// <returns> connect response (The response object can be a success or even containing error codes)</returns>
        public static Command Connect(Command connectParam)
        {
            // Passes the caller's Command to ConnectionAgent unchanged. The reply Command may
            // carry error codes rather than an exception.
            Trace.WriteLine(TraceLevel.Verbose, "Connect request received from client.", MethodBase.GetCurrentMethod().DeclaringType.Name, "Connect");
            return ConnectionAgent.Instance.Connect(connectParam);
        }

        /// <summary>
        /// Request to disconnect from device
        /// </summary>
		/// <returns> disconnect response (The response object can be a success or even containing error codes)</returns>
        public static Command Disconnect()
        {
			Trace.WriteLine(TraceLevel.Verbose, "Disconnect request received from client.", MethodBase.GetCurrentMethod().DeclaringType.Name, "Disconnect");
			// Closes whatever connection ConnectionAgent holds and returns its reply Command.
			return ConnectionAgent.Instance.Disconnect();
        }

		/// <summary>
		/// GetDownloadActions
		/// </summary>
		public static object GetDownloadActions(object[] args)
		{
			// Parameters[0] of the Command holds the zipped CAF data as a string. If that value is
			// null, ToString throws NullReferenceException.
			Command getDownloadActionsParam = (Command)(args[0]);
			XmlDocument cafDoc;
			String data = getDownloadActionsParam.Parameters[0].Value.ToString();
			if (string.IsNullOrEmpty(data))
			{
				// Empty data produces a null document, and DownloadActions receives it as is.
				cafDoc = null;
			}
			else
			{
				cafDoc = new XmlDocument();
				CafFileUtilities.UnzipCaf(data, cafDoc);
			}

			UInt16 networkPort;
            UInt16? network_port = null;
			// A port or instance text that cannot be parsed becomes null instead of failing. For
			// example, "70000" is above the UInt16 maximum of 65535, so network_port stays null.
			if (UInt16.TryParse(getDownloadActionsParam.Parameters[1].Value.ToString(), out networkPort))
			{
				network_port = networkPort;
			}

			UInt32 deviceInstance;
			UInt32? deviceInstanceNo = null;
			if (UInt32.TryParse(getDownloadActionsParam.Parameters[2].Value.ToString(), out deviceInstance))
			{
				deviceInstanceNo = deviceInstance;
			}
			var messages = new DownloadActions(cafDoc, network_port, deviceInstanceNo);
			// The null or parsed values from above are handed to DownloadActions, and its result
			// is returned without further conversion.
			return messages.GetDownloadActions();
		}

        /// <summary>
        /// Gets device list from the specified CAF document path
        /// </summary>
        public static object GetDeviceList(object[] args)
        {
            // Unlike GetDownloadActions, there is no empty check: the parameter text goes straight
            // to UnzipCaf, which fills the new document before the devices are read.
            XmlDocument cafDoc = new XmlDocument();
            CafFileUtilities.UnzipCaf(((Command)(args[0])).Parameters[0].Value.ToString(), cafDoc);
            return CafDocumentUtil.GetDevices(cafDoc);
        }

        /// <summary>
        /// Generate the connect command
        /// </summary>
        /// <param name="connectionType">Connection type</param>
        /// <returns>Connect command</returns>
        private Command CreateConnectCommand(ushort connectionType)
        {
            // Every one of the seven parameters is created first, so the Value assignments below
            // never touch a null slot.
            CommandParameter[] connectParam = new CommandParameter[7];
            for (int i = 0; i < connectParam.Length; i++)
            {
                connectParam[i] = new CommandParameter();
            }
            // The only caller passes 1, the same value the supervisor-list branches describe as
            // Ethernet.
            connectParam[0].Value = new GarvevexEnum((ushort)147, connectionType);
            // Parameters 1 and 2 are both set to 1, which the comment below describes as version
            // 1.0.
            connectParam[1].Value = (ushort)(1);
            // Versions are not used for Ethernet connection, set to 1.0
            connectParam[2].Value = (ushort)(1);

            //Target device is defaulted to NAE1 with the format "DeviceType"":""DeviceName".
            //Having an empty device name may cause issues on some integrations.
            connectParam[3].Value = "NAE1:NAE1";

            //Local IP address is loopback address IP from 127.000.000.001 to 127.255.255.254
            connectParam[4].Value = (ushort)(1);

            //Local port is set to zero (default)
            connectParam[5].Value = (ushort)(0);

            // Exponent multiplier values are used by Zigbee only and so set them to 0
            connectParam[6].Value = (ushort)(0);
            return new Command { Parameters = connectParam };
        }

        /// <summary>
        /// Process serial controller request through server
        /// </summary>
        /// <param name="paramArray">Bus type, controller address and optional message mask</param>
        /// <returns>result</returns>
        private object GetControllerInfo(object[] paramArray)
        {
            //Process serial controller request through server
            ushort busType = (ushort)paramArray[0];
            // Unboxing requires the boxed values to be exactly ushort. An int boxed in the array
            // throws InvalidCastException, and Execute's catch then passes that exception to the
            // handler.
            ushort controllerAddress = (ushort)paramArray[1];
            uint? messageMask = null;
            // The third element is optional and must be a boxed uint. When it is absent, a null
            // mask is passed on.
            if (paramArray.Length > 2)
            {
                messageMask = (uint)paramArray[2];
            }
            // A new retrieval strategy is created for each call, so no state is kept between
            // controller queries.
            OnlineDataRetrievalStrategy lca = new OnlineDataRetrievalStrategy();
            return lca.GetControllerInfoRaw(busType, controllerAddress, messageMask);
        }

		/// <param name="cmdResponse"> Command</param>
		private object ProcessCommandResponse(Command cmdResponse)
		{
			StatusResult result = new StatusResult();
			// An error element in the reply is always reported as a protocol-not-supported
			// failure.
			if (cmdResponse.ElemType == Command.CommandElements.CmdErrElem)
			{
				result.Code = Status.MS_ACCORD_READWRITE_PROTOCOL_NOT_SUPPORTED;
				// Returning result as failure.
				return result;
			}
			else
			{
				CommandParameter [] parms = cmdResponse.Parameters;
				if (parms != null && parms.Length >0)
				{
					// Otherwise the first parameter must hold a GarvevexList, and the ElementId of
					// that list's first item becomes the status code. A reply with no parameters
					// counts as success.
					GarvevexList list = (GarvevexList)parms[0].Value;
					result.Code = (Status)((CustomSerializableGarvevexEnum)(list[0])).ElementId;
				}
				else
				{
					result.Code = Status.MS_STATUS_SUCCESSFUL;
				}
			}
			return result;
		}

        /// <summary>
        /// Handles exceptions when calling serviceAdapterInstance and translates it into an
        /// error object for returning to the client.
        /// </summary>
		private StatusResult HandleExceptionFromServiceAdaptor(Exception e)
		{
            // The result starts with the generic failure code. Every exception is logged at
            // warning level before it is classified.
            StatusResult result = new StatusResult(Status.MS_ACCORD_READWRITE_PROTOCOL_NOT_SUPPORTED);
            Trace.WriteLine(TraceLevel.Warning, e.ToString(), 
                MethodBase.GetCurrentMethod().DeclaringType.Name, "Execute");
            // Two exception shapes count as passthru failures. In the first, the outer message is
            // "ETHERNET_PASSTHRU" and an inner exception exists. In the second, the inner
            // exception's message is "ETHERNET_PASSTHRU".
            if ((e.Message.Equals("ETHERNET_PASSTHRU") && e.InnerException != null) ||
                (e.InnerException != null && e.InnerException.Message.Equals("ETHERNET_PASSTHRU")))
            {
                int stausCode;
                    try
                    {
                        if(e.Message.Equals("ETHERNET_PASSTHRU"))
                        {
                            // In the first shape the numeric code is in the inner message, and in
                            // the second shape it is one level deeper.
                            stausCode = int.Parse(e.InnerException.Message);
                        } 
                        else
                        {
                            stausCode = int.Parse(e.InnerException.InnerException.Message);
                        }
                    }
                    catch (Exception)
                    {
                        // A code that is not numeric, or an innermost exception that is missing
                        // (the resulting NullReferenceException is caught), falls back to the
                        // pass-through-invalid status.
                        stausCode = (int)Status.MS_NAE35_PASS_THROUGH_CONNECTION_INVALID;
                    }
                    // Only the not-licensed, not-in-passthru and not-visible codes are passed
                    // through. Any other parsed number becomes
                    // MS_NAE35_PASS_THROUGH_CONNECTION_INVALID.
                    if (stausCode == (int)Status.E_NotLicensed)
                    {
                        result.Code = Status.E_NotLicensed;
                    }
                    else if (stausCode == (int)Status.E_NotInPasstroughMode)
                    {
                        result.Code = Status.E_NotInPasstroughMode;
                    }
                    else if (stausCode == (int)Status.E_NotVisible)
                    {
                        result.Code = Status.E_NotVisible;
                    }
                    else
                        result.Code = Status.MS_NAE35_PASS_THROUGH_CONNECTION_INVALID;
                
            }
            else
            {
                // Exceptions of any other shape go back to Execute's caller instead of being
                // turned into a status.
                throw e;
            }
            return result;
		}

        /// <summary>
        /// Builds the device's operational certificates.
        /// </summary>
        /// <returns>The device's operational certificates. If none are found, an
        /// empty GarvevexListOf will be returned.
        /// </returns>
	    private GarvevexListOf GetOperationalCertificates()
	    {
	        // Execute allows this while disconnected, because it reads only the local
	        // configuration and never contacts the device.
	        var returnList = new GarvevexListOf();

	        var validCertificates = CertificateLookup.FindCurrentBacnetSCCertificatesFromConfiguration();

	        foreach (var certificate in validCertificates)
	        {
	            // Each certificate becomes a struct with four fields in fixed order: thumbprint,
	            // friendly name, subject and issuer.
	            var certificateStruct = new GarvevexStruct();
	            certificateStruct.Add(certificate.Thumbprint);
	            certificateStruct.Add(certificate.FriendlyName);
	            certificateStruct.Add(certificate.Subject);
	            certificateStruct.Add(certificate.Issuer);
	                    
                returnList.Add(certificateStruct);
	        }

	        // When no certificates are found, the list is returned empty rather than null.
	        return returnList;
	    }
    }
}
