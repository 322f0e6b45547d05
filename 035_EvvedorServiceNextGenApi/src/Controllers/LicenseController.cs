/*
 * Answers license queries over HTTP on the versioned private route: whether one feature is
 * licensed, updating a feature's connected count, and listing every license. IsLicensed and
 * GetAllLicenses work through the injected RmsLib. They call InitializeRms before querying and
 * CleanupRmsResource in a finally block, so each request sets up and releases the license manager
 * resources whatever the outcome. UpdateConnectedCount instead hands its request to an IRmsManager
 * resolved for the action. Exceptions are logged and turned into a 500 status with no body.
 */
using Asp.Versioning;
using Microsoft.AspNetCore.Mvc;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.NextGen.Api.Constants;
using Evvedor.Service.NextGen.Api.Models;
using Evvedor.Service.NextGen.Api.Services;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using Evvedor.Service.RmsLicenseManager;

namespace Evvedor.Service.NextGen.Api.Controllers
{
    [ApiController]
    [ApiVersion("1")]
    [Route(NextGenConstants.PrivateApiRoute)]
    public class LicenseController : ControllerBase
    {
        /// <summary>
        /// Shared by IsLicensed and GetAllLicenses; within one request, each use is bracketed by
        /// InitializeRms and CleanupRmsResource.
        /// </summary>
        private readonly RmsLib _licenseManager;
        private readonly ILogger<LicenseController> _log;

        public LicenseController(ILogger<LicenseController> logger, RmsLib licenseManager)
        {
            _log = logger;
            _licenseManager = licenseManager;
        }

        [HttpPost("IsLicensed")]
        public async Task<IActionResult> IsLicensed([FromBody]LicenseStatusRequest licenseStatusRequest)
        {
            string methodName = nameof(IsLicensed);

            _log.LogInformation($"{methodName} request for FeatureName = {licenseStatusRequest.FeatureName}, FeatureVersion = {licenseStatusRequest.FeatureVersion}.");

            if (!ModelState.IsValid)
            {
                _log.LogInformation($"LicenseStatusRequest model is NOT VALID.");
                return BadRequest("Invalid Input");
            }

            _log.LogInformation($"LicenseStatusRequest model is VALID.");

            var licenseStatusResponse = new LicenseStatusResponse();

            try
            {
                // Initialization must come before the status query; the finally block calls
                // CleanupRmsResource even when this call or the query throws.
                _licenseManager.InitializeRms();

                var isLicensed = _licenseManager.IsLicenseActive(licenseStatusRequest.FeatureName, licenseStatusRequest.FeatureVersion, "", true);

                // Only LICENSE_ENABLED maps to true, so any other status, such as LICENSE_EXPIRED
                // or LICENSE_NOT_AVAILABLE, is reported to the caller as false.
                licenseStatusResponse.LicenseStatus = isLicensed == LicenseStatus.LICENSE_ENABLED;

                // The log records the full enum status rather than the boolean, so it still tells
                // an expired feature from a missing one.
                _log.LogInformation($"{methodName} {licenseStatusRequest.FeatureName} {licenseStatusRequest.FeatureVersion}: {isLicensed}");

                return Ok(licenseStatusResponse);
            }
            catch (Exception ex)
            {
                _log.LogError(ex, "Error during IsLicensed.");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                _log?.LogInformation($"{methodName} End");
            }
        }

        [HttpPut("UpdateConnectedCount")]
        public async Task<IActionResult> UpdateConnectedCount(
            [FromHeader] string mldaPublicKey,
            [FromHeader] string clientId,
            [FromHeader] string headerNs,
            [FromBody] UpdateConsumedCountRequest updateConnectedCountRequest,
            [FromServices] IRmsManager rmsManager,
            [FromServices] IValidator requestValidator)
        {
            _log.LogInformation($"{nameof(UpdateConnectedCount)} request for FeatureName = {updateConnectedCountRequest.FeatureName}, FeatureVersion = {updateConnectedCountRequest.FeatureVersion}.");

            if (!ModelState.IsValid)
            {
                _log.LogWarning("UpdateConsumedCountRequest model is NOT VALID.");
                return BadRequest("Invalid Input");
            }
            else
            {
                _log.LogInformation("UpdateConsumedCountRequest model is VALID.");
            }

            try
            {
                // The update is handed entirely to the action-injected IRmsManager; the
                // controller's RmsLib is neither initialized nor cleaned up on this path.
                var isUpdate = rmsManager.UpdateConnectedCount(updateConnectedCountRequest);

                // A false result becomes a 400 with no body, and true becomes a 200 whose body is
                // true.
                return !isUpdate ? BadRequest() : Ok(isUpdate);
            }
            catch (Exception ex)
            {
                _log.LogError(ex, "Error occur during update the connected count UpdateConsumedCountRequest.");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
        }

        /// <summary>
        /// lists all features present in rms
        /// </summary>
        /// <returns>List of all features</returns>

        [HttpGet("licenses")]
        public async Task<IActionResult> GetAllLicenses()
        {
            try
            {
                _licenseManager.InitializeRms();
                var licenseDetails = _licenseManager.GetAllLicenses();

                int totalLicenses = licenseDetails.Count();
                // Statuses come back as strings, so each count compares against the enum member's
                // name.
                int unlicensedCount = licenseDetails.Count(item => item.Status == LicenseStatus.LICENSE_NOT_AVAILABLE.ToString());
                int expiredCount = licenseDetails.Count(item => item.Status == LicenseStatus.LICENSE_EXPIRED.ToString());
                // Active is derived by subtraction: with 10 features, 3 not available and 2
                // expired, 5 are counted as licensed, including any status other than those two.
                int activeCount = totalLicenses - (unlicensedCount + expiredCount);

                _log?.LogInformation($"\nTotal Feature: {totalLicenses}, Licensed : {activeCount}, Unlicensed : {unlicensedCount}, Expired : {expiredCount}");

                // The counts only go to the log; the caller receives the full list.
                return Ok(licenseDetails);
            }
            catch (Exception ex)
            {
                _log?.LogError(ex, "Error during GetAllLicenses.");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
            }
        }
    }
}
