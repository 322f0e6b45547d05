// Named by a using line in GetCompatibleFeatureInfo.cs; no type of it is used.
namespace Evvedor.Service.NextGen.RmsLicenseManager.Helpers;
