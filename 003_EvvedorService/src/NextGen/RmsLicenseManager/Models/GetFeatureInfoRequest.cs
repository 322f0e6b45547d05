/*
 * Immutable request for feature information on one device: a device id plus the name and version
 * pairs to look up. The pair list is marked required.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class GetFeatureInfoRequest
{
    public GetFeatureInfoRequest(string deviceId, IEnumerable<Feature> features)
    {
        DeviceId = deviceId;
        Features = features;
    }

    public string DeviceId { get; }

    [Required]
    public IEnumerable<Feature> Features { get; }
}
