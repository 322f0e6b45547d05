/*
 * Decides a host's scheme by requesting the same properties file over https and http at once and
 * taking the first successful answer. Both requests share one DiscoveryState; their callbacks
 * report success or failure into it. DetectConnectionScheme blocks in Wait until one request
 * succeeds or both fail, then aborts whichever is still running. The scheme is not the protocol
 * that answered: the file's buildVersion line picks https for 8.1 or later and http otherwise.
 * Loopback hosts skip probing and use the configured SiteDirectorPort and scheme.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using SolreTra.Garvevex.Logging;

namespace SolreTra.Garvevex.WebReferences
{
    internal sealed class HttpsOrHttpParallelConnectionBehavior : HttpsOrHttpDefaultConnectionBehavior
    {
        private ILog log = LogFactory.getInstance();
        /// <summary>
        /// Both values are read from UrlSettings when the behavior is constructed and are used only
        /// by the loopback shortcut.
        /// </summary>
        private readonly int port = UrlSettings.Instance.SiteDirectorPort;
        private readonly string scheme = UrlSettings.Instance.Scheme;

        public override ConnectionEntry DetectConnectionScheme(string host)
        {
            if (host.Equals("127.0.0.1", StringComparison.Ordinal) || host.Equals("localhost", StringComparison.OrdinalIgnoreCase))
            {
                log.Write(Level.INFO, "Local traffic defaults to https.");
                log.Write(Level.DEBUG, "Port is " + port);
                return new ConnectionEntry(scheme, host, port);
            }
		    const string propertiesPath = "localhost/garvevex/com/jalberio/garvevex/GarvevexProperties.properties";

            // Building from a placeholder host and then setting Host keeps the path while
            // inserting the target host. With no explicit port, the scheme's default port is
            // probed.
            var uriBuilder = new UriBuilder("https://" + propertiesPath) { Host = host };
            var state = new DiscoveryState();
            // The https request starts first, but the two run concurrently and neither call
            // blocks.
            BeginHttpWebRequest(uriBuilder.Uri, HttpsWebRequestComplete, state);

            uriBuilder = new UriBuilder("http://" + propertiesPath) { Host = host };
            BeginHttpWebRequest(uriBuilder.Uri, HttpWebRequestComplete, state);

            // Returns once a callback reports success or both report failure. The 10 second abort
            // on each request limits how long a silent server can hold it.
            state.Wait();
            state.StopRequests();

            // The port comes from PortToOverride, not from the probe: an "https" result uses
            // SecurePort (443 by default) and an "http" result uses NonSecurePort (80 by default).
            return state.DidCompleteSuccessfully ?
                new ConnectionEntry(state.SchemeToOverride, host, state.PortToOverride) : null;
        }

        private void BeginHttpWebRequest(Uri uri, AsyncCallback callback, DiscoveryState state)
        {
            log.Write(Level.INFO, string.Format("BeginHttpWebRequest : {0}", uri));
            var request = (HttpWebRequest)WebRequest.Create(uri);
            request.Timeout = 10000;
            request.ReadWriteTimeout = 10000;
            // Recorded before the request starts, so the completion callback, which may run on
            // another thread right away, finds the request and its stopwatch in the state.
            state.SetRequestForScheme(uri.Scheme, request);
            var asyncResult = request.BeginGetResponse(callback, state);
            // HttpWebRequest.Timeout does not apply to BeginGetResponse, so a thread-pool wait
            // aborts the request if it has not completed after 10000 ms. The abort makes
            // EndGetResponse throw, and the request then reports a failure.
            ThreadPool.RegisterWaitForSingleObject(asyncResult.AsyncWaitHandle, (s, timedOut) => { if (timedOut) request.Abort(); }, null, request.Timeout, true);
            state.SetAsyncHandlerForScheme(uri.Scheme, asyncResult);
        }

        private void HttpsWebRequestComplete(IAsyncResult asyncResult)
        {
            var state = (DiscoveryState) asyncResult.AsyncState;
            var stopWatch = state.HttpsStopwatch;
            WebRequestComplete(asyncResult, state, state.HttpsRequest, stopWatch);        
        }

        private void HttpWebRequestComplete(IAsyncResult asyncResult)
        {
            var state = (DiscoveryState) asyncResult.AsyncState;            
            var stopWatch = state.HttpStopwatch;
            WebRequestComplete(asyncResult, state, state.HttpRequest,  stopWatch);        
        }

        private void WebRequestComplete(IAsyncResult asyncResult, DiscoveryState state, HttpWebRequest request, Stopwatch stopWatch)
        {
            var uri = request.RequestUri;
            var scheme = uri.Scheme;
            // Example: a line "buildVersion=8.2.1" parses to 8.2.1, which is at least 8.1, so
            // https is chosen. A file with no such line leaves 0.0 and http is chosen.
            var minimumBuildVersion = new Version(8, 1);
            var foundVersion = new Version(0, 0);

            try
            {                
                using (var response = (HttpWebResponse)request.EndGetResponse(asyncResult))
                {                    
                    if (response.StatusCode == HttpStatusCode.OK)
                    {
		                using (var responseStream = response.GetResponseStream())
		                {
                            if (responseStream != null) 
                            {
                                using (StreamReader sr = new StreamReader(responseStream))
                                {
                                    string line;
                                    while ((line = sr.ReadLine()) != null)
                                    {
                                        if (line.StartsWith("buildVersion="))
                                        {
                                            // The text after the first '=' must parse as a
                                            // Version. Otherwise the constructor throws and this
                                            // request counts as failed.
                                            foundVersion = new Version(line.Split('=')[1]);
                                            break;
                                        }
                                    }
                                }    
                            }
		                }
		                log.Write(Level.INFO, "HTTP request completed.");
                        // Whichever request gets a 200 response first decides, and it sets the
                        // scheme the same way whatever protocol it used, so an answer received
                        // over https can still choose http.
                        if (foundVersion >= minimumBuildVersion)
                            state.SetDiscoveryCompletedSuccessfully("https");
                        else
                            state.SetDiscoveryCompletedSuccessfully("http");
                        return;
                    }
                }
            }
            catch (Exception exception)
            {                
                // The stopwatch is stopped only here, to put the elapsed time into the warning.
                stopWatch.Stop();
                log.Write(Level.WARNING, string.Format("{0} : {1:N0}ms : {2} ({3})", scheme, stopWatch.ElapsedMilliseconds, exception.Message, uri));                
            }
            // Reached after any exception or after a response other than 200 OK.
            state.SetDiscoveryCompletedWithError(scheme);
        }       
        
        /// <summary>
        /// Shared between the two concurrent requests and the waiting caller. _allComplete releases
        /// Wait, while the per-scheme events record failures so that _allComplete is set on failure
        /// only once both requests have failed.
        /// </summary>
        private class DiscoveryState
        {
            private readonly ManualResetEvent _allComplete = new ManualResetEvent(false);
            private readonly ManualResetEvent _httpsComplete = new ManualResetEvent(false);
            private readonly ManualResetEvent _httpComplete = new ManualResetEvent(false);
            private readonly int securePort = UrlSettings.Instance.SecurePort;
            private readonly int nonSecurePort = UrlSettings.Instance.NoneSecurePort;

            public HttpWebRequest HttpsRequest { get; private set; }

            public HttpWebRequest HttpRequest { get; private set; }

            public IAsyncResult HttpsAsyncResult { get; private set; }

            public IAsyncResult HttpAsyncResult { get; private set; }

            public Stopwatch HttpsStopwatch { get; private set; }

            public Stopwatch HttpStopwatch { get; private set; }

            public bool DidCompleteSuccessfully { get; private set; }

            public string SchemeToOverride { get; private set; }

            /// <summary>
            /// Any value other than exactly "https", including null before a success, yields
            /// NonSecurePort.
            /// </summary>
            public int PortToOverride
            {
                get
                {
                    if (!string.IsNullOrEmpty(SchemeToOverride) && SchemeToOverride.Equals("https"))
                    {
                        return securePort;
                    }
                    return nonSecurePort;
                }
            }

	        public void SetRequestForScheme(string scheme, HttpWebRequest request)
            {
                switch (scheme)
                {
                    case "https":
                        HttpsRequest = request;
                        HttpsStopwatch = Stopwatch.StartNew();
                        break;
                    case "http":
                        HttpRequest = request;
                        HttpStopwatch = Stopwatch.StartNew();                        
                        break;
                }
            }

	        public void SetAsyncHandlerForScheme(string scheme, IAsyncResult asyncResult)
            {
                switch (scheme)
                {
                    case "https":
                        HttpsAsyncResult = asyncResult;
                        break;
                    case "http":
                        HttpAsyncResult = asyncResult;
                        break;
                }
            }

	        public void SetDiscoveryCompletedSuccessfully(string schemeToOverride)
            {
                DidCompleteSuccessfully = true;
                SchemeToOverride = schemeToOverride;
                _allComplete.Set();
            }

	        public void SetDiscoveryCompletedWithError(string scheme)
            {
                // Any scheme other than "http" is counted as the https request.
                if (scheme.Equals("http"))
                {
                    _httpComplete.Set();
                }
                else
                {
                    _httpsComplete.Set();
                }
                // WaitOne(0) checks both events without blocking, so only the second failure to
                // arrive sets _allComplete.
                if (_httpComplete.WaitOne(0) && _httpsComplete.WaitOne(0))
                {
                    _allComplete.Set();
                }
            }

            /// <summary>
            /// Called after Wait, so the request that decided has already completed and only the
            /// other one is aborted. The aborted request still runs its callback, which records a
            /// failure.
            /// </summary>
            public void StopRequests()
            {
                if (!HttpAsyncResult.IsCompleted)
                {
                    HttpRequest.Abort();
                }
                if (!HttpsAsyncResult.IsCompleted)
                {
                    HttpsRequest.Abort();
                }
            }

            public void Wait()
            {
                _allComplete.WaitOne();
            }
        }
    }
}
