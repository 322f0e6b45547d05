/*
 * Contract for building one FeatureInfo for a compatible license pack from license records, the
 * registered max count, a stackable flag and a connected count.
 */
using System.Collections.Generic;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.RmsLicenseManager.Helpers;

public interface IGetCompatibleFeatureInfo
{
    FeatureInfo GetCompatibleFeatureInformation(CompatibleLicensePacks compatiblePack, IEnumerable<LicenseInformation> licenseInformation, int registerMaxCount, bool isStackableLicense, int connectedCount);
}
