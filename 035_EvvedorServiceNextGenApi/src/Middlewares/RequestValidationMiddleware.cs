/*
 * Runs ahead of the controller actions and rejects requests whose identity headers or device id
 * fail the injected validator. It answers 401 with a short text body, or 500 when validation
 * itself throws. Header checks are skipped for actions in a fixed list, and device id checks are
 * skipped when the connection looks local. Otherwise the device id is read from a deviceId header
 * for listed GET actions, or by buffering and deserializing the JSON body into the type mapped to
 * the action name. The body is then rewound so model binding can read it again, and the next
 * delegate runs only once every check has passed.
 */
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Mvc.Controllers;
using Microsoft.Extensions.Logging;
using Newtonsoft.Json;
using Evvedor.Service.Constants.Model;
using Evvedor.Service.NextGen.Api.Models;
using Evvedor.Service.NextGen.Api.Services;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Threading.Tasks;

namespace Evvedor.Service.NextGen.Api.Middlewares
{
    public class RequestValidationMiddleware
    {
        private readonly RequestDelegate _next;
        private readonly ILogger<RequestValidationMiddleware> _log;
        /// <summary>
        /// These are names of request headers, not values; the values read under them are what
        /// IsValidHeaders receives.
        /// </summary>
        private readonly string clientId = "clientId";
        private readonly string headerNs = "headerNs";
        /// <summary>
        /// Keys are controller method names, not route segments. An action missing here makes the
        /// body lookup throw KeyNotFoundException, which GetDeviceIdFromRequest turns into null and
        /// therefore a 401. ProxySettingDetails has no case in the switch below, so it also yields
        /// null.
        /// </summary>
        private readonly IDictionary<string, Type> actionRequestMapping = new Dictionary<string, Type>
            {
                { "RegisterFeature", typeof(FeatureRegisterRequest) },
                { "UnregisterFeature", typeof(FeatureUnregisterRequest) },
                { "GetFeatureInfo", typeof(GetFeatureInfoRequest) },
                { "UpdateConnectedCount", typeof(UpdateConsumedCountRequest) },
                { "IsLicensed", typeof(LicenseStatusRequest) },
                { "UpdateProxyDetails", typeof(ProxySettingDetails) }
            };
        private readonly IList<string> skipValidatingHeaders = new List<string>()
                {
                    "GetLockingCode"
                };
        /// <summary>
        /// For these names the device id comes from a header only when the request is a GET; any
        /// other method with these names falls through to the body path.
        /// </summary>
        private readonly IList<string> getActionMethods = new List<string>
        {
            "GetLockingCode",
            "GetAllLicenses"
        };

        public RequestValidationMiddleware(RequestDelegate next, ILoggerFactory loggerFactory)
        {
            _next = next;
            _log = loggerFactory.CreateLogger<RequestValidationMiddleware>();
        }

        /// <summary>
        /// IValidator arrives as an Invoke parameter rather than a constructor argument, so the
        /// container resolves it for each request instead of once for the middleware's lifetime.
        /// </summary>
        public async Task Invoke(HttpContext httpContext, IValidator validator)
        {
            var request = httpContext?.Request;
            var actionDescriptor = httpContext?.GetEndpoint()?.Metadata.GetMetadata<ControllerActionDescriptor>();

            var controllerName = actionDescriptor?.ControllerName;
            var actionName = actionDescriptor?.ActionName;
            _log?.LogInformation($"Controller name {controllerName} > Method name {actionName} Start");

            #region Header validation
            if (IsHeadersCheckNotNeeded(actionName))
            {
                _log.LogInformation($"Skipping Headers validation for {actionName}");
            }
            else if (!validator.IsValidHeaders(request?.Headers[clientId], request?.Headers[headerNs]))
            {
                _log.LogWarning($"Invalid request header for {actionName}");
                // Writing the 401 and returning stops the pipeline, so neither the device id check
                // nor the controller action runs.
                httpContext.Response.StatusCode = (int)HttpStatusCode.Unauthorized;
                await httpContext.Response.WriteAsync("Invalid request header");
                return;
            }
            #endregion Header validation


            #region DeviceId validation
            try
            {
                if (IsDeviceIdCheckNotNeeded(request))
                {
                    _log.LogInformation($"Skipping DeviceId validation for {actionName}");
                    // This call sits inside the try, so an exception thrown further down the
                    // pipeline on this path is caught below and answered as 500 with the
                    // validation error text.
                    await _next(httpContext);
                    return;
                }

                var deviceId = await GetDeviceIdFromRequest(request, actionName);

                // Null covers every failure inside GetDeviceIdFromRequest, including an empty
                // body, malformed JSON, an unmapped action and a mapped type without a DeviceId
                // case.
                if (string.IsNullOrEmpty(deviceId))
                {
                    _log.LogWarning($"Invalid deviceId for {actionName}");
                    httpContext.Response.StatusCode = (int)HttpStatusCode.Unauthorized;
                    await httpContext.Response.WriteAsync("Invalid deviceId");
                    return;
                }

                if (!await validator.IsValidDeviceId(deviceId))
                {
                    _log.LogWarning($"DeviceId = '{deviceId}' doesn't Match for {actionName}");
                    httpContext.Response.StatusCode = (int)HttpStatusCode.Unauthorized;
                    await httpContext.Response.WriteAsync("Invalid DeviceId");
                    return;
                }
            }
            catch (Exception ex)
            {
                _log.LogError($"Exception: {ex}");
                httpContext.Response.StatusCode = (int)HttpStatusCode.InternalServerError;
                await httpContext.Response.WriteAsync("Error in validating request.");
                return;
            }
            #endregion DeviceId validation

            // Reached only after a non-empty device id passed the validator; this call is outside
            // the try, so downstream exceptions propagate normally.
            await _next(httpContext);
        }

        /// <summary>
        /// Gets DeviceId from request
        /// </summary>
        internal async Task<string> GetDeviceIdFromRequest(HttpRequest request, string actionName)
        {
            _log?.LogInformation("Get DeviceId from request");
            try
            {
                // A null request skips this branch and then throws on ContentLength in the next
                // condition, which the catch below turns into null.
                if (request?.Method == HttpMethods.Get && getActionMethods.Contains(actionName))
                {
                    //requested deviceId from header in case of GET request
                    var deviceId = (string)request.Headers["deviceId"];
                    if (string.IsNullOrEmpty(deviceId))
                    {
                        _log?.LogWarning($"No data in request for {actionName}");
                    }
                    return deviceId;
                }
                else if (request.ContentLength == null || request.ContentLength <= 0)
                {
                    _log?.LogWarning($"No data in request for {actionName}");
                    return null;
                }

                _log?.LogInformation($"Read request body for {actionName}");

                // Buffering lets the body stream be read here and again by model binding;
                // resetting Position to 0 afterwards keeps the controller from receiving an
                // already consumed body.
                request.EnableBuffering();
                var reqBody = await new System.IO.StreamReader(request.Body, Encoding.UTF8).ReadToEndAsync();
                request.Body.Position = 0;
                _log?.LogInformation($"Request body data: {reqBody}");

                //Deserialize request body data based on action name
                return JsonConvert.DeserializeObject(reqBody, actionRequestMapping[actionName]) switch
                {
                    FeatureRegisterRequest featureRegisterRequest => featureRegisterRequest?.DeviceId,
                    FeatureUnregisterRequest featureUnregisterRequest => featureUnregisterRequest?.DeviceId,
                    GetFeatureInfoRequest featureInfoRequest => featureInfoRequest?.DeviceId,
                    LicenseStatusRequest licenseStatusRequest => licenseStatusRequest?.DeviceId,
                    UpdateConsumedCountRequest updatedCountRequest => updatedCountRequest?.DeviceId,
                    _ => null,
                };
            }
            catch (Exception ex)
            {
                _log?.LogError($"Error in Get DeviceId from request for {actionName} : {ex}");
                return null;
            }
        }

        /// <summary>
        /// Checks whether request DeviceId validation is needed or not
        /// </summary>
        internal bool IsDeviceIdCheckNotNeeded(HttpRequest httpRequest)
        {
            _log?.LogInformation("Check if DeviceId validation not needed");
            // A null request leaves requestConnection null, so the first check sees both addresses
            // as null and the method returns true.
            var requestConnection = httpRequest?.HttpContext.Connection;

            //Skip DeviceId validation for unit tests
            if (requestConnection?.RemoteIpAddress == null && requestConnection?.LocalIpAddress == null)
            {
                return true;
            }

            //Skip DeviceId validation for local requests
            if (requestConnection.RemoteIpAddress != null)
            {
                if (requestConnection.LocalIpAddress == null)
                {
                    return IPAddress.IsLoopback(requestConnection.RemoteIpAddress);
                }

                return requestConnection.RemoteIpAddress.Equals(requestConnection.LocalIpAddress);
            }

            // Reached only when the local address is known and the remote one is not, and the
            // device id is then required.
            return false;
        }

        /// <summary>
        /// Checks whether the Header check is needed for the action or not
        /// </summary>
        internal bool IsHeadersCheckNotNeeded(string actionName)
        {
            // List.Contains compares strings case-sensitively, so an action name differing only in
            // case from GetLockingCode still gets header validation.
            return skipValidatingHeaders.Contains(actionName);
        }
    }
}
