/*
 * Request body for setting a feature's connected count: name and version have the same length
 * limits as the status request, the count must be zero or more, and the device id may be omitted.
 */
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Service.NextGen.Api.Models
{
    public class UpdateConsumedCountRequest
    {
        [Required(AllowEmptyStrings = false)]
        [StringLength(24)]
        public required string FeatureName { get; set; }

        [Required(AllowEmptyStrings = false)]
        [StringLength(11)]
        public required string FeatureVersion { get; set; }

        [Required(AllowEmptyStrings = false)]
        [Range(0, int.MaxValue)]
        public required int ConnectedCount { get; set; }

        public string? DeviceId { get; set; }
    }
}
