/*
 * Response body carrying one flag with the result of a license status check.
 */
namespace Evvedor.Service.NextGen.Api.Models
{
    public class LicenseStatusResponse
    {
        public bool LicenseStatus { get; set; }
    }
}
