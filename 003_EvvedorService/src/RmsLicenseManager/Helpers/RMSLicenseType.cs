/*
 * License combining modes; LicenseInformation casts the raw is_additive field to this.
 */
namespace Evvedor.Service.RmsLicenseManager.Helpers;

public enum RMSLicenseType
{
    Additive = 0,
    Exclusive = 1,
    Aggregate = 2
}
