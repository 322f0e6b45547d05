/*
 * Carries one integer, NewlyAddedFeatureId, as the registration result.
 */
namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class FeatureRegisterResponse
{
    public int NewlyAddedFeatureId { get; set; }
}
