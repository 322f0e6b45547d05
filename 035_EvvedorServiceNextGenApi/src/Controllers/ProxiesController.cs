/*
 * Reads and updates the proxy settings over the versioned private route. The PUT first passes the
 * client id, header namespace and body to IRequestValidator, so IProxyDataAccess stores nothing
 * unless validation completes without throwing. After that, an InvalidInputException becomes a
 * 400, and any other failure becomes a 500 with a message. The GET returns the stored settings
 * from IProxyDataAccess.
 */
using Asp.Versioning;
using Microsoft.AspNetCore.Mvc;
using Evvedor.Service.Constants.Model;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.NextGen.Api.Constants;
using Evvedor.Service.NextGen.Constants.Enum;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using Evvedor.Service.NextGen.Api.Services;

namespace Evvedor.Service.NextGen.Api.Controllers
{
    [ApiController]
    [ApiVersion("1")]
    [Route(NextGenConstants.PrivateApiRoute)]
    public class ProxiesController : ControllerBase
    {
        private readonly IProxyDataAccess _proxyDataAccess;
        private readonly IRequestValidator _requestValidator;
        private readonly ILogger<FeatureController> _log;

        public ProxiesController(
            ILoggerFactory loggerFactory,
            IRequestValidator requestValidator,
            IProxyDataAccess proxyDataAccess)
        {
            // Missing dependencies fail construction at once rather than surfacing later as a null
            // reference inside an action.
            _requestValidator = requestValidator ?? throw new ArgumentNullException(nameof(requestValidator));
            _proxyDataAccess = proxyDataAccess ?? throw new ArgumentNullException(nameof(proxyDataAccess));

            // The factory is checked before CreateLogger is called on it below.
            if (loggerFactory == null)
            {
                throw new ArgumentNullException(nameof(loggerFactory));
            }

            _log = loggerFactory.CreateLogger<FeatureController>();
        }

        /// <summary>
        /// The PUT method updates the Proxy details
        /// </summary>
        /// <response code="200"> Success Response</response>
        /// <response code="400"> Invalid Request</response>
        /// <response code="500"> Internal Server Error </response>
        [HttpPut("proxies")]
        public async Task<IActionResult> UpdateProxyDetails(
            [FromHeader] string clientId,
            [FromHeader] string headerNs,
            [FromBody] ProxySettingDetails request)
        {
            try
            {
                // Validate the request
                await _requestValidator.ValidateUpdateProxyDetailsRequest(clientId, headerNs, request);

                // Update the proxy setting
                _proxyDataAccess.SetProxySetting(request);

                // Reaching this line means validation returned and the setting was stored, so the
                // response reports Success.
                UpdateProxySettingResponse response = new UpdateProxySettingResponse(ProxySettingResponseStatus.Success);
                return Ok(response);
            }
            catch (InvalidInputException inputEx)
            {
                // This catch must stay ahead of the general Exception catch, since C# rejects a
                // specific catch placed after a broader one; the null-conditional access keeps the
                // logging from throwing when the body itself is null.
                _log?.LogError(inputEx, $"IsManual: {request?.IsManual} with Url: {request?.ProxyHostUrl} and PortNo: {request?.ProxyPortNo}");
                return BadRequest("Invalid Request");
            }
            catch (Exception ex)
            {
                // The same request fields are logged for any other failure, whether it happened in
                // validation or in storing the setting.
                _log?.LogError(ex, $"IsManual: {request?.IsManual} with Url: {request?.ProxyHostUrl} and PortNo: {request?.ProxyPortNo}");
                return StatusCode(StatusCodes.Status500InternalServerError, "An error occurred while updating proxy details");
            }
        }

        /// <summary>
        /// The GET method gets the Proxy details
        /// </summary>
        /// <response code="200"> Success Response</response>
        /// <response code="500"> Internal Server Error </response>
        [HttpGet("proxies")]
        public async Task<IActionResult> GetProxyDetails(
            [FromHeader] string clientId,
            [FromHeader] string headerNs)
        {
            try
            {
                // Get the proxy setting
                ProxySettingDetails proxySettingDetails = _proxyDataAccess.GetProxySetting();
                // The settings object is returned as GetProxySetting yields it, with no validation
                // on the read path.
                return Ok(proxySettingDetails);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "An error occurred while getting the proxy details");
                return StatusCode(StatusCodes.Status500InternalServerError, "An error occurred while getting the proxy details");
            }
        }
    }
}
