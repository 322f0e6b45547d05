/*
 * Five enum members named after vendor-info attributes, valued 0 to 4 in order.
 */
namespace Evvedor.Service.RmsLicenseManager.Helpers;

public enum VendorInfoAttributes
{
    licType,
    aoms,
    requestor,
    env,
    compatiblePacks
}
