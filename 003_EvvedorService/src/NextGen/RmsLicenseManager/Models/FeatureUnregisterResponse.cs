/*
 * Wraps the outcome of a feature unregistration as a FeatureUnregisterStatus.
 */
using Evvedor.Service.Constants.Enum;

namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class FeatureUnregisterResponse
{
    public FeatureUnregisterStatus FeatureUnregisterStatus { get; set; }
}
