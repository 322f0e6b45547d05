/*
 * Serves the device locking code on a GET under the versioned private route, fetching it from an
 * IRmsManager injected into the action rather than the constructor. The string is returned in a
 * 200, and any exception is logged and becomes a 500 with no body.
 */
using Asp.Versioning;
using Microsoft.AspNetCore.Mvc;
using Evvedor.Service.NextGen.Api.Constants;
using Evvedor.Service.NextGen.Api.Services;

namespace Evvedor.Service.NextGen.Api.Controllers
{
    [ApiController]
    [ApiVersion("1")]
    [Route(NextGenConstants.PrivateApiRoute)]
    public class LockingCodeController : ControllerBase
    {
        private readonly ILogger<LockingCodeController> _log;

        public LockingCodeController(ILogger<LockingCodeController> logger)
        {
            _log = logger;
        }

        [HttpGet("GetLockingCode")]
        public async Task<IActionResult> GetLockingCode([FromServices] IRmsManager rmsManager)
        {
            _log.LogInformation($"GetLockingCode request.");

            try
            {
                var response = rmsManager.GetLockingCode();

                return Ok(response);
            }
            catch (Exception ex)
            {
                _log.LogError(ex, "Error during GetLockingCode");
                return StatusCode(StatusCodes.Status500InternalServerError);
            }
        }
    }
}
