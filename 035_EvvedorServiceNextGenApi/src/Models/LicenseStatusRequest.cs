/*
 * Request body for a license status check, naming a feature and version with length limits and the
 * device id; all three are required and must be non-empty.
 */
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Service.NextGen.Api.Models
{
    public class LicenseStatusRequest
    {
        [Required(AllowEmptyStrings = false)]
        [StringLength(24)]
        public required string FeatureName { get; set; }

        [Required(AllowEmptyStrings = false)]
        [StringLength(11)]
        public required string FeatureVersion { get; set; }

        [Required(AllowEmptyStrings = false)]
        public required string DeviceId { get; set; }
    }
}
