/*
 * Sends JSON HTTP requests to a service on localhost and turns unsuccessful responses into
 * exceptions. The port comes from an app setting. Derived classes call CallApi, which builds a
 * fresh RestSharp client for each call, attaches header, query, form and body parameters, and runs
 * the request synchronously. Any status other than 200, 201 or 202 goes to HandleApiResponse,
 * which throws an ApiException (or, for some connection failures, a plain Exception) whose code is
 * chosen by status range, by specific status, by the underlying WebException when the status is 0,
 * or by ErrorMapper. Each call is traced in a finally block, whether it returns or throws.
 */
using System;
using System.Collections.Generic;
using System.Net;
using RestSharp;
using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Common.Service;
using Evvedor.Ui.Common;
using Evvedor.Common.Configuration;

namespace Evvedor.Ui.ExternalInterface.ApiBase
{
    /// <summary>
    /// API client is mainly responsible for making the HTTP call to the API backend.
    /// </summary>
    public class ApiBase
    {
        #region Fields
        /// <summary>
        /// Key of the app setting holding the local service port; it is read only once, in the
        /// constructor, so a changed setting affects only instances created afterwards.
        /// </summary>
        private const string PUSPortNumber = "JalberioProductUpdateServicePortNumber";
        private const string DefaultPortNumber = "9003";
        /// <summary>
        /// The {0} placeholder receives the port, giving the base URL that every request path is
        /// resolved against.
        /// </summary>
        private const string localHostUrl = "http://localhost:{0}/api/";
        private RestClient _restClient;
        private const string HeaderParameterValue = "application/json";
        private readonly ILogger _logWriter;
        #endregion

        #region Constructor

        /// <summary>
        /// Protected, so only derived API classes can create an instance and reach CallApi.
        /// </summary>
        protected ApiBase()
        {
            _logWriter = Logger.Instance();

            BasePath = String.Format(localHostUrl, AppSettings.GetStringValue(PUSPortNumber, DefaultPortNumber));

        }
        #endregion

        #region Properties
        private string BasePath { get; set; }
        private RestClient RestClient
        {
            get
            {
                return _restClient;
            }
            set
            {
                _restClient = value;
            }
        }

        #endregion

        /// <summary>
        /// Makes the HTTP request (Sync).
        /// </summary>
        /// <param name="path"> Endpoint path.</param>
        /// <param name="method"> HTTP method.</param>
        /// <param name="queryParams"> Query parameters.</param>
        /// <param name="postBody"> HTTP body (POST request).</param>
        /// <param name="headerParams"> Header parameters.</param>
        /// <param name="formParams"> Form parameters.</param>
        /// <param name="fileParams"> File parameters.</param>
        /// <param name="authSettings"> Authentication settings.</param>
        /// <returns></returns>
        protected RestResponse CallApi(
           String path, Method method, Dictionary<String, String> queryParams, String postBody,
           Dictionary<String, String> headerParams, Dictionary<String, String> formParams,
           Dictionary<String, FileParameter> fileParams, String[] authSettings)
        {
            // Passes the current process-wide protocol flags to AppHelper and stores what it
            // returns; ServicePointManager is global, so this affects every HTTP connection in the
            // AppDomain, not just this client.
            ServicePointManager.SecurityProtocol = AppHelper.SetProtocolType(ServicePointManager.SecurityProtocol);

            // The client is null on entry because the finally block clears it after every call, so
            // each request gets a new client built from BasePath.
            if ((RestClient == null))
            {
                RestClient = new RestClient(BasePath);
            }
             
            var request = new RestRequest(path, method) {RequestFormat = DataFormat.Json};
            RestResponse restResponse;


            /* Header parameter handler */
            foreach (var param in headerParams)
            {
                // headerParams, queryParams and formParams are enumerated without null checks, so
                // callers must pass a dictionary, empty if there are no parameters.
                request.AddParameter(param.Key, param.Value, ParameterType.HttpHeader);
            }

            /* Query parameter handler */
            foreach (var param in queryParams)
            {
                request.AddParameter(param.Key, param.Value, ParameterType.QueryString);
            }

            /* Form parameter handler */
            foreach (var param in formParams)
            {
                request.AddParameter(param.Key, param.Value, ParameterType.GetOrPost);
            }

            /* Body parameter handler */
            if (postBody != null)
            {
                // The body is added only when postBody is non-null, as a request-body parameter
                // with the JSON content type.
                request.AddParameter(HeaderParameterValue, postBody, HeaderParameterValue, ParameterType.RequestBody);
            }
            // Reset so that the finally block can tell whether Execute produced a response.
            restResponse = null;
            // There is no catch here: exceptions from Execute or HandleApiResponse propagate to
            // the caller after the finally block has logged and dropped the client.
            try
            {
                // The cast assumes Execute returns the concrete RestResponse type.
                restResponse = (RestResponse)RestClient.Execute(request);
                // Only 200, 201 and 202 count as success; any other status, including 0 when no
                // response arrived, goes to HandleApiResponse, which throws in every path once it
                // is given a response.
                if (restResponse.StatusCode != HttpStatusCode.OK &&
                    restResponse.StatusCode != HttpStatusCode.Created &&
                    restResponse.StatusCode != HttpStatusCode.Accepted)
                {
                    HandleApiResponse(restResponse, path);
                }
            }
           
            finally
            {
                // If Execute threw, an empty response stands in, so the trace below does not
                // dereference null.
                restResponse = restResponse ?? new RestResponse();

                // The trace includes the raw postBody and the response content.
                _logWriter.Trace("ApiClient", string.Format("Status Code:{0} # \n Response content: {1} # \n Request parameters: {2} # \n API Name: {3} {4}",
                    restResponse.StatusCode, restResponse.Content, postBody, request.Method, request.Resource));
                // Discarding the client here is what makes the null check above recreate it on the
                // next call.
                RestClient = null;
            }

            return restResponse;
        }

        /// <summary>
        /// Classifies a failed response and throws; the order of checks decides which code wins
        /// when a status fits more than one branch.
        /// </summary>
        private void HandleApiResponse(RestResponse restResponse, string apiPath)
        {
            // A null response is the only case that returns without throwing.
            if (restResponse == null) return;

            if (restResponse.StatusCode == HttpStatusCode.BadRequest)
            {
                try
                {
                    // A 400 response is reported as ServerError, with an empty message and the
                    // whole response attached as error content.
                    throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ServerError, string.Empty, restResponse);
                }
                catch (ApiException)
                {
                    
                    throw;
                }
                catch (Exception ex)
                {

                    throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ServerError, ex.Message, restResponse);
                }
            }

            else if ((Int32)restResponse.StatusCode >= 100 && (Int32)restResponse.StatusCode < 200 ||
                    (Int32)restResponse.StatusCode >= 300 && (Int32)restResponse.StatusCode < 400 ||
                     (Int32)restResponse.StatusCode == 429)
            {
                // Informational (1xx), redirection (3xx) and 429 statuses keep their HTTP status
                // as the error code, with the response body as the message.
                throw new ApiException((Int32)restResponse.StatusCode, restResponse.Content, restResponse);
            }
            
            switch (restResponse.StatusCode)
            {
                case HttpStatusCode.ProxyAuthenticationRequired:
                    {
                        // 407 becomes ProductUpdateServiceLocallyDownCode, with the enum member's
                        // name as the message and no response attached.
                        throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ProductUpdateServiceLocallyDownCode, ServerMessageCodes.CLCResponseCodes.ProductUpdateServiceLocallyDownCode.ToString());
                    }
                case HttpStatusCode.BadGateway:
                case HttpStatusCode.GatewayTimeout:
                    {
                        // 502 and 504 are logged and raised as Error, carrying RestSharp's
                        // transport error message rather than the body.
                        _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse", "The local product update service on your machine is down.");
                        throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.Error, restResponse.ErrorMessage);
                    }

                default:
                    break;
            }

            // A status of 0 means no HTTP status was received, so the cause is read from the
            // transport exception.
            if ((Int32)restResponse.StatusCode == 0)
            {
                // The type comparison is exact, so subclasses of WebException skip the switch and
                // fall through to the generic exception below.
                if (restResponse.ErrorException != null && restResponse.ErrorException.GetType() == typeof(WebException))
                {
                    var error = ((WebException)restResponse.ErrorException);

                    switch (error.Status)
                    {

                        // Connection, keep-alive and name-resolution failures are logged twice and
                        // raised as ServerDownCode.
                        case WebExceptionStatus.ConnectFailure:
                        case WebExceptionStatus.KeepAliveFailure:
                        case WebExceptionStatus.NameResolutionFailure:
                            {
                                _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse",
                                    $"HTTP status {error.Status} received for {apiPath}.");
                                _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse",
                                    "The local product update service on your machine is down.");
                                throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ServerDownCode, restResponse.ErrorMessage, restResponse);
                            }
                        // A timeout also becomes ServerDownCode but is not logged.
                        case WebExceptionStatus.Timeout:
                            {
                                throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ServerDownCode, restResponse.ErrorMessage, restResponse);
                            }
                        default:
                            {
                                // Try to determine an HTTP status code from the response
                                var httpWebResponse = ((HttpWebResponse)error.Response);
                                // Without an attached HTTP response, or with a status other than
                                // 407, 502 or 504, control breaks out to the generic exception
                                // below.
                                if (httpWebResponse != null)
                                {
                                    switch (httpWebResponse.StatusCode)
                                    {
                                        case HttpStatusCode.ProxyAuthenticationRequired:
                                            {
                                                _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse",
                                                    $"HTTP status {(int)HttpStatusCode.ProxyAuthenticationRequired} received for {apiPath}.");
                                                throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ProductUpdateServiceLocallyDownCode, ServerMessageCodes.CLCResponseCodes.ProductUpdateServiceLocallyDownCode.ToString());
                                            }

                                        case HttpStatusCode.BadGateway:
                                        case HttpStatusCode.GatewayTimeout:
                                            {
                                                _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse",
                                                    $"HTTP status {((int)httpWebResponse.StatusCode)} received for {apiPath}.");
                                                throw new ApiException((int)ServerMessageCodes.CLCResponseCodes.ServerDownCode, restResponse.ErrorMessage);
                                            }
                                    }
                                }

                                break;
                            }
                    }
                }
                // Every status-0 case that did not throw above ends here and is logged with the
                // number 1214.
                _logWriter.Error("ExternalInterface.ApiBase.HandleApiResponse", restResponse.ErrorMessage, 1214);
                // This is a plain Exception rather than an ApiException, so callers catching only
                // ApiException will not see it.
                throw new Exception(restResponse.ErrorMessage);
            }
            // Any remaining status is translated by ErrorMapper; for example, 500 maps to
            // ServerError and 501 to ServerDownCode.
            throw new ApiException(ErrorMapper.GetClcResponseCode((Int32)restResponse.StatusCode), restResponse.ErrorMessage, restResponse);
        }
    }
    /// <summary>
    /// API exception
    /// </summary>
    [Serializable]
    public class ApiException : Exception
    {
        /// <summary>
        /// Gets or sets the error code (HTTP status code)
        /// </summary>
        /// <value>The error code (HTTP status code).</value>
        public int ErrorCode { get; private set; }

        /// <summary>
        /// Gets or sets the error content (body json object)
        /// </summary>
        /// <value>The error content (Http response body).</value>
        public object ErrorContent { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApiException"/> class.
        /// </summary>
        /// <param name="errorCode">HTTP status code.</param>
        /// <param name="message">Error message.</param>
        public ApiException(int errorCode, string message) : base(message)
        {
            // Used where no response body is attached, so ErrorContent stays null.
            ErrorCode = errorCode;
            ErrorContent = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ApiException"/> class.
        /// </summary>
        /// <param name="errorCode">HTTP status code.</param>
        /// <param name="message">Error message.</param>
        /// <param name="errorContent">Error content.</param>
        public ApiException(int errorCode, string message, object errorContent)
            : base(message)
        {
            // ErrorContent holds whatever the caller passes; in ApiBase that is the full
            // RestResponse.
            ErrorCode = errorCode;
            ErrorContent = errorContent;
        }
    }
}
