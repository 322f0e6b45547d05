using System;
using System.Net;
using System.Diagnostics;
using SolreTra.Garvevex;
using System.ComponentModel;
using System.Web.Services.Protocols;
using SolreTra.GarvevexIII.Security;
using SolreTra.Garvevex.WebReferences;

namespace SolreTra.GarvevexIII.WebReferences
{
	/// <summary>
	/// Used when a client and server must sync time.
	/// </summary>
	/// <param name="serverTime"></param>
	public delegate bool RequestSetSystemTimeCallback(DateTime serverTime);

	/// <summary>
	/// This class is the base class of the _login and timestamp clock classes auto-generated
	/// from the respective WSDL entries.  If you change this file to a non auto-generated
	/// state, please update this comment section.
	/// </summary>
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class GarvevexSoapHttpClientProtocol : SoapHttpClientProtocol, IRemoteClock, ILoginRequired
	{
		#region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public GarvevexSoapHttpClientProtocol()
        {
            // The clock is created before the setting is read, so it exists even if reading the
            // setting throws.
            _remoteClock = new InternalClock();
            try
            {
                bRetrievedTime = false;
                // Convert.ToBoolean returns false for a missing (null) setting. Any text other
                // than "true" or "false", in any case, throws FormatException and falls back to
                // false below.
                AdsInDifferentTimeZone = Convert.ToBoolean(Garvevex.ConfigurationSettings.AppSettings["AdsInDifferentTimeZone"]);
            }
            catch
            {
                AdsInDifferentTimeZone = false;
            }
        }
		#endregion

        #region Public Methods
        /// <summary>
        /// Retreives time of the ADS.
        /// </summary>
        public void GetAdsCurrentTime()
        {
            // Get Url for Login service and use to get time service based on the url.
            // Create a TimeService that we can use to get server time.
            try
            {
                // Once a stamp is stored, later calls return without contacting the server. A null
                // stamp or a failure leaves the flag clear, so the next call tries again.
                if (bRetrievedTime)
                    return;
                // The time service is reached on the same host and port as this service, under the
                // time service's own path.
                UriBuilder bld = new UriBuilder(this.Url);
                string strHostName = bld.Host;
                int intPort = bld.Port;
                TimeService timeService = new TimeService();
                bld = new UriBuilder(timeService.Url);
                bld.Host = strHostName;
                bld.Port = intPort;
                timeService.Url = bld.ToString();
                TimeStamp stamp = timeService.GetCurrentTime();
                if (stamp != null)
                {
                    _remoteClock.CurrentTime = stamp.UtcDateTime;
                    bRetrievedTime = true;              
                }
            }
            catch (System.Exception e)
            {
                // Failures are only traced. The caller gets no exception and the clock keeps its
                // previous value.
                Trace.WriteLine(string.Format("{0}.{1} - {2}.", nameof(GarvevexSoapHttpClientProtocol),
                    nameof(GetAdsCurrentTime), e.Message));
            }
        }

        /// <summary>
        /// Called by the WebClientProtocol to override Web request creation
        /// </summary>
        /// <param name="uri">Requested URI</param>        
        /// <returns>WebRequest to execute</returns>
        /// <remarks>Called by Create</remarks>
        protected override WebRequest GetWebRequest(Uri uri)
        {
            // The connection manager may redirect the URI before the request is built, so the
            // request and its headers go to the overridden address.
            uri = GarvevexClientConnectionManager.Instance.OverrideUri(uri);

            // This cast holds only for http and https URLs.
            HttpWebRequest webRequest = (HttpWebRequest)base.GetWebRequest(uri);
            // Every call opens a new connection rather than reusing a pooled one.
            webRequest.KeepAlive = false;

            if(!String.IsNullOrEmpty(ClientIPAddress)) 
            {
                webRequest.Headers.Add("X_FORWARDED_FOR", ClientIPAddress + ":" + Port);
            }

            return webRequest;
        }
        #endregion Public Methods

        #region synchronous
        /// <summary>
        /// Method is to implement authentication (or LoginService specific header infomation), into annotation of all WebService method.
        /// provide unified exception handle
        /// </summary>
        protected object[ ] Invoke( string methodName, object[ ] parameters)
        {
            // Hides SoapHttpClientProtocol.Invoke. The generated proxy resolves to this method,
            // but a call through a base-class reference skips the retry.
            try
            {
                return base.Invoke( methodName, parameters);
            }
            catch ( SoapException e )
            {
                // Only SoapException is retried. Transport errors such as WebException propagate
                // unchanged.
                return RetryOnAuthenticationFailure( methodName, parameters, e);
            }
        }

        private object[ ] RetryOnAuthenticationFailure( string methodName, object[ ] parameters, Exception e)
        {
            // The first four messages match case-insensitively as whole strings. The prefix test
            // is case-sensitive and also catches longer variants of the password message. Any
            // other fault is rethrown as is.
            if (  string.Compare( e.Message, "Authentication failed.", true) == 0
                || string.Compare( e.Message, "Time stamp expires.", true) == 0
                || string.Compare( e.Message, "Invalid Credentials", true) == 0
                || string.Compare( e.Message, "Invalid User password entered.  Please try again", true) == 0
                || e.Message.StartsWith("Invalid User password entered"))
            {
                // For this host name the credentials are rebuilt locally and the call is replayed
                // at once, without fetching the server time. The old user name is copied onto the
                // new result.
                if (LoginResult != null && string.Equals(LoginResult.HostName, "JALBERIO-UI", System.StringComparison.OrdinalIgnoreCase))
                {
                    var userName = LoginResult.UserName;
                    LoginResult = IntraComputerSecurity.GetUILoginResult();
                    LoginResult.UserName = userName;
                    // base.Invoke skips this wrapper, so a second failure goes straight to the
                    // caller instead of triggering another retry.
                    return base.Invoke(methodName, parameters);
                }

                // Assume the time is not consist ant between client and server. Get the time from server and call it again.
                bool bGetAdsTime = false;
                // Any failure while fetching the time rethrows the original SoapException, not the
                // time service error.
                try
                {
                    // The following "Get server time" is to ensure any unexpected connection downtime after logon
                    // can be handled gracefully.
                    // Create a TimeService that we can use to get server time.
                    UriBuilder bld = new UriBuilder(this.Url);
                    string strHostName = bld.Host;
                    int intPort = bld.Port;
                    TimeService timeService = new TimeService();
					// This is the only change required for Tool.
					// Tool shipped UI will not use WebReferences and get the value from TM application configuration value to set to Remote URL to local host /GarvevexIII/Tool instead of /GarvevexIII/WS/
					// Tool site login set url to localhost so cannot use ConnectTo because user does not know the host which sct is trying to connect.
					if (this.Url.IndexOf(@"/Tool/") != -1)
					{timeService.Url = timeService.Url.Replace(@"/WS/", @"/Tool/");}

					// Host and port come from this service's URL. The path stays the time
					// service's own, switched from WS to Tool above when this URL uses the Tool
					// path.
					bld = new UriBuilder(timeService.Url);
					bld.Host = strHostName;
					bld.Port = intPort;
					timeService.Url = bld.ToString();

                    // A null stamp leaves bGetAdsTime false, so the original fault is rethrown
                    // below.
                    TimeStamp stamp = timeService.GetCurrentTime();
                    if (stamp != null)
                    {
                        bGetAdsTime = true;
                        // The handler's return value is ignored. The clock below is updated
                        // whether or not the system time was set.
                        if (SetSystemTime)
                        {
                            if (RequestSetSystemTimeHandler != null)
                            {
                                RequestSetSystemTimeHandler(stamp.UtcDateTime);
                            }
                        }

                        _remoteClock.CurrentTime = stamp.UtcDateTime;
                    }
                }
                catch (System.Exception)
                {
                    // Assume the time between client and server is consistant. Ignore the time setup.
                    throw e;
                }

                // Without a server time there is no replay, and the caller sees the original
                // fault.
                if (bGetAdsTime)
                {
                    // Intra-computer mode applies only when LoginResult has UserId -1. Otherwise
                    // the replay reuses the existing LoginResult, with only the clock updated.
                    if (IsIntraComputer)
                    {
                        // This is to handle security issue.
                        // Get site current time from SomeUrl.
                        TimeService timeService = new TimeService(HostName, Port);
						// This is the only change required for Tool.
						// Tool shipped UI will not use WebReferences and get the value from TM application configuration value to set to Remote URL to local host /GarvevexIII/Tool instead of /GarvevexIII/WS/
						// Tool site login set url to localhost so cannot use ConnectTo because user does not know the host which sct is trying to connect.
						if (this.Url.IndexOf(@"/Tool/") != -1)
						{timeService.Url = timeService.Url.Replace(@"/WS/", @"/Tool/");}

                        DateTime siteLocalTime;
                        // If group does not have unlimited access rights sctintracomputer.dll com interop will not work
                        // Should just fall through to else part of code and skip logic to check logon time
                        // skip logic to check logon time was only needed for initial handshake between SCT and TM
                        // since loginResult is already set do not need to check with logon time.

                        // Keep logon time logic to skip com interop and handle intracomputer login only when first SCT sign in.
						// This is required to handle certificate issue, because tool has different urls for login service that requires certificate exchange.
						if (timeService.TryGetLocalDateTime(out siteLocalTime))
                        {
                            // Get login result based on site's published UTC offset, and send return the result.
                            LoginResult = IntraComputerSecurity.GetLoginResultForServer(siteLocalTime);

                            // The offset is the clock's time, just set from the server's UTC
                            // stamp, minus the site's local time. For example, 14:00 UTC and 09:00
                            // local give +5 hours.
                            TimeSpan newOffset = InternalClock.CurrentTime - siteLocalTime;
                            // The cached offset is written only when it changed. The else branch
                            // falls back to this cached value.
                            if (IntraComputerSecurity.SiteUtcOffset != newOffset)
                            {
                                IntraComputerSecurity.SiteUtcOffset = newOffset;
                            }
                        }
                        else
                        {
                            // Something went wrong in contacting site to get local UTC offset.
                            // Use cached offset.

                            LoginResult = IntraComputerSecurity.GetLoginResult(InternalClock.CurrentTime);
                        }
                    }

                    // Time is set and we successfully logged in again. 
                    return base.Invoke(methodName, parameters);
                }
                else
                {
                    // Revert to original exception.
                    throw e;
                }
            }
            else
            {
                throw e;
            }
        }
        #endregion synchronous

        #region asynchronous
        //
        // Asynchronous calls can support a separate thread
        // pool for time out monitoring by implementing its own
        // BeginInvoke, EndInvoke, ProbeRequestTimedOut override functions
        //
        // Any other advanced async call support could be implemented
        // from BeginInvoke and EndInvoke
        //
        // The override functions called out here are the minimum functions
        // required to support a separate thread pool for monitoring timeouts
        //

        class InvocationState
        {
            /// <summary>
            /// Carries the method name and parameters so that a failed async call can be replayed
            /// with the same arguments.
            /// </summary>
            internal readonly string MethodName;
            internal readonly object[] Parameters;
            internal readonly AsyncResult<object[]> CallersContext;

            internal InvocationState(string methodName, object[] parameters, AsyncResult<object[]> callersContext)
            {
                MethodName = methodName;
                Parameters = parameters;
                CallersContext = callersContext;
            }
        }

        /// <summary>
        /// Method is to implement authentication (or LoginService specific header infomation), into annotation of all WebService method.
        /// override from base class
        /// </summary>
        protected IAsyncResult BeginInvoke(string methodName, object[] parameters, AsyncCallback callersCallback, object callersState)
        {
            // The caller gets this wrapper, not the base IAsyncResult. EndInvoke casts to it, so
            // passing any other IAsyncResult throws InvalidCastException.
            AsyncResult<object[]> returnResult = new AsyncResult<object[]>(callersCallback, callersState);
            InvocationState invocationState = new InvocationState(methodName, parameters, returnResult);
            // OnSoapResponse completes the wrapper. The invocation state it receives is what makes
            // a replay possible.
            IAsyncResult asyncResult = base.BeginInvoke(methodName, parameters, OnSoapResponse, invocationState);
            // One-shot wait on the request's handle, with this.Timeout in milliseconds; the
            // request is aborted if the wait expires first. An infinite Timeout (-1) never fires.
            System.Threading.ThreadPool.RegisterWaitForSingleObject(asyncResult.AsyncWaitHandle, OnCompletedOrTimedOut, asyncResult, this.Timeout, true);
            return returnResult;
        }

        /// <summary>
        /// Runs on a thread pool thread. The state is the base WebClientAsyncResult, not the
        /// caller's wrapper.
        /// </summary>
        private static void OnCompletedOrTimedOut( object state, bool timedOut)
        {
            if (timedOut)
            {
                WebClientAsyncResult r = (WebClientAsyncResult)state;
                // The abort makes the pending base EndInvoke throw, and that exception reaches the
                // caller through the general catch in OnSoapResponse.
                r.Abort();
            }
        }

        /// <summary>
        /// Method to serve 'parentAsyncResult' to simplify Callback function in the AsyncCallback delegate.
        /// override from base class, must override both BeginXXX and EndXXX.
        /// </summary>
        protected object[] EndInvoke( IAsyncResult asyncResult)
        {
            // Accepts only results created by this class's BeginInvoke.
            return ((AsyncResult<object[]>) asyncResult).EndInvoke();
        }

        /// <summary>
        /// Callback of asynchronous call.
        /// </summary>
        private void OnSoapResponse( IAsyncResult myContext)
        {
            object[] parameters;
            InvocationState invocationState = (InvocationState)myContext.AsyncState;
            try
            {
                parameters = base.EndInvoke(myContext);
                // Passes on how the original request completed, so the caller's callback can tell.
                invocationState.CallersContext.SetAsCompleted(parameters, myContext.CompletedSynchronously);
            }
            catch (SoapException soapException)
            {
                try
                {
                    // The retry runs synchronously on the completion thread, including the time
                    // service call and the replayed request. This thread is held until both
                    // finish.
                    parameters = RetryOnAuthenticationFailure(invocationState.MethodName, invocationState.Parameters, soapException);
                    invocationState.CallersContext.SetAsCompleted(parameters, myContext.CompletedSynchronously);
                }
                catch (Exception exception)
                {
                    ((AsyncResultNoResult)invocationState.CallersContext).SetAsCompleted(exception, myContext.CompletedSynchronously);
                }
            }
            catch (Exception e)
            {
                ((AsyncResultNoResult)invocationState.CallersContext).SetAsCompleted(e, myContext.CompletedSynchronously);
            }
        }

        #endregion asynchronous

        #region IRemoteClock Members

        /// <summary>
        /// The last time the remote _login system sent its notion of time.  At the time of login this will
        /// be set as the last _login.  As the web client acts, this is updated.
        /// </summary>
        public InternalClock InternalClock
        {
            get
            {
                return _remoteClock;
            }
            set
            {
                _remoteClock = value;
            }
        }
        #endregion

        #region ILoginRequired Members

        /// <summary>
        /// The _login result is the token of success that is returned to the app once an Enterprise.
        /// Server is successfully called and the app provides correct _login credentials.
        /// </summary>
        public LoginResult LoginResult
        {
            get 
            { 
                return _loginResult;
            }
            set 
            { 
                _loginResult = value;
            }
        }

        public string ClientIPAddress
        {
            get 
            { 
                return _clientIPAddress;
            }
            set 
            { 
                _clientIPAddress = value;
            }
        }

        #endregion

        #region Private members
        private string HostName
        {
            get
            {
                // Parsed from Url on every access, so an invalid Url throws UriFormatException
                // here.
                return new Uri(this.Url).Host;
            }
        }

        private int Port
        {
            get
            {
                return new Uri(this.Url).Port;
            }
        }

        #endregion Private members

		#region Public Properties
		/// <summary>
		/// Called only from the retry path, and only when SetSystemTime is true.
		/// </summary>
		public RequestSetSystemTimeCallback RequestSetSystemTimeHandler { get; set; }

        //
        // When IntraComputer flag is true, then the intra computer security mechanism
        // is enabled
        // 
        private bool IsIntraComputer
        {
            get
            {
                // Without a login result, intra-computer mode is off.
                if (LoginResult == null)
                {
                    return false;
                }

                return LoginResult.UserId == -1;
            }
        }
		#endregion

        private InternalClock _remoteClock;
		/// <summary>
		/// When true, a retry passes the server's UTC time to RequestSetSystemTimeHandler before
		/// updating the clock.
		/// </summary>
		public bool SetSystemTime;
        /// <summary>
        /// Read from the AdsInDifferentTimeZone setting at construction; false when the setting is
        /// missing or cannot be parsed.
        /// </summary>
        public bool AdsInDifferentTimeZone;
        /// <summary>
        /// Set only by GetAdsCurrentTime after a non-null stamp. The retry path updates the clock
        /// without setting it.
        /// </summary>
        private bool bRetrievedTime;
        private LoginResult _loginResult;
        private string _clientIPAddress;
    }
}
