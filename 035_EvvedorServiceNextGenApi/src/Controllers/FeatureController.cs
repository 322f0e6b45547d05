/*
 * Exposes three versioned POST endpoints that register, unregister and query licensed features
 * through the shared license manager. Each action first awaits the request validator with the
 * clientId and headerNs headers and the body. It then calls the manager and returns the result as
 * 200. An InvalidInputException becomes a 400 carrying its message, and any other exception
 * becomes a bare 500. The finally block releases the manager's resources on every exit, including
 * when validation throws before anything was set up. RegisterFeature and GetFeatureInfo call
 * InitializeRms before their manager call.
 */
using Asp.Versioning;
using Microsoft.AspNetCore.Mvc;
using Microsoft.Extensions.Logging;
using Evvedor.Service.NextGen.Api.Models;
using Evvedor.Service.NextGen.Api.Services;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using System;
using System.Text;
using System.Threading.Tasks;

namespace Evvedor.Service.NextGen.Api.Controllers
{
    [ApiController]
    [ApiVersion("1")]
    [Route("sm/api/v{version:apiVersion}")]
    public class FeatureController : ControllerBase
    {
        private readonly Evvedor.Service.RmsLicenseManager.RmsLib _licenseManager;
        private readonly IRequestValidator _requestValidator;
        private readonly ILogger<FeatureController> _log;

        /// <summary>
        /// The logger factory may be null, which leaves _log null, so every log call in this class
        /// goes through the null-conditional operator.
        /// </summary>
        public FeatureController(ILoggerFactory loggerFactory, Evvedor.Service.RmsLicenseManager.RmsLib licenseManager, IRequestValidator requestValidator)
        {
            _licenseManager = licenseManager;
            _requestValidator = requestValidator;
            _log = loggerFactory?.CreateLogger<FeatureController>();
        }

        [HttpPost("RegisterFeature")]
        public async Task<IActionResult> RegisterFeature([FromHeader] string clientId, [FromHeader] string headerNs, [FromBody] FeatureRegisterRequest request)
        {
            try
            {
                _log?.LogInformation("Start");
                await _requestValidator.ValidateRegisterFeatureRequest(clientId, headerNs, request);
                // Initialization happens only after validation returns without throwing, so a
                // rejected request never initializes the manager but still reaches the cleanup in
                // finally.
                _licenseManager.InitializeRms();

                var response = _licenseManager.RegisterFeature(request);
                return Ok(response);
            }
            catch (InvalidInputException ex)
            {
                // request can be null when body binding failed, so its fields are read with ?. to
                // keep the catch block itself from throwing.
                _log?.LogError(ex, $"Feature Name {request?.FeatureName} and Version {request?.FeatureVersion}.");
                return BadRequest(ex.Message);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, $"Feature Name {request?.FeatureName} and Version {request?.FeatureVersion}.");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
            finally
            {
                // Runs after success, after either catch and after a validation failure that
                // preceded InitializeRms, so every exit of the action ends with this call.
                _licenseManager.CleanupRmsResource();
                _log?.LogInformation("End");
            }
        }

        /// <summary>
        /// The route segment is DeregisterFeature but the action name is the method name
        /// UnregisterFeature, and the validation middleware keys its body type lookup on that
        /// method name, so renaming the method changes what the middleware deserializes.
        /// </summary>
        [HttpPost("DeregisterFeature")]
        public async Task<IActionResult> UnregisterFeature([FromHeader] string clientId, [FromHeader] string headerNs, [FromBody] FeatureUnregisterRequest request)
        {
            try
            {
                _log?.LogInformation("Start");
                await _requestValidator.ValidateUnregisterFeatureRequest(clientId, headerNs, request);

                var response = _licenseManager.UnregisterFeature(request);

                // response may be null, so only its status is read through ?. here.
                _log?.LogInformation($"Unregister feature {request.FeatureName} and {request.FeatureVersion} response is {response?.FeatureUnregisterStatus}.");
                return Ok(response);
            }
            catch (InvalidInputException ex)
            {
                _log?.LogError(ex, $"Feature Name {request?.FeatureName} and Version {request?.FeatureVersion}");
                return BadRequest(ex.Message);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, $"Feature Name {request?.FeatureName} and Version {request?.FeatureVersion}");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                _log?.LogInformation("End");
            }
        }

        [HttpPost("GetFeatureInfo")]
        public async Task<IActionResult> GetFeatureInfo([FromHeader] string clientId, [FromHeader] string headerNs, [FromBody] GetFeatureInfoRequest request)
        {
            try
            {
                _log?.LogInformation("Start");
                await _requestValidator.ValidateGetFeatureInfoRequest(clientId, headerNs, request);
                _licenseManager.InitializeRms();

                var response = _licenseManager.GetFeatureInfo(request);

                // for log purpose
                var builder = new StringBuilder();
                // A null response would throw at this loop and be answered as 500 by the generic
                // catch; otherwise each entry starts and ends with a newline, so two features log
                // as two separated lines after the prefix.
                foreach (var item in response)
                {
                    builder.AppendLine($"\nName: {item.FeatureName}, Version: {item.FeatureVersion}, Status: {item.Status}, " +
                         $"Max count: {item.MaxCount}, Connected count: {item.ConnectedCount}, Expired on: {item.ExpiredOn}");
                }
                _log?.LogInformation($"Get feature info response: {builder}");

                return Ok(response);
            }
            catch (InvalidInputException ex)
            {
                // Unlike the other two actions, these error logs omit the feature name and
                // version.
                _log?.LogError(ex, "Invalid Input Error");
                return BadRequest(ex.Message);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Exception");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                _log?.LogInformation("End");
            }
        }
    }
}
