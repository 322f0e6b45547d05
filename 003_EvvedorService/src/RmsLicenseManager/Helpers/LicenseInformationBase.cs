/*
 * Abstract description of one license feature: identity, expiry, trial and grace flags, license
 * model and type, and locking details. LicenseInformation implements it from Sentinel RMS structs.
 * Only Aid, IsFeatureTimeTampered, LicenseModelType and CompatiblePacks are settable; the others
 * are read-only views.
 */
using System;
using SentinelRMSCore.Structs;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.RmsLicenseManager.Helpers;

public abstract class LicenseInformationBase
{
    public abstract string Aid { get; set; }
    public abstract bool AllowVM { get; }
    public abstract bool EnforceMajorityRule { get; }
    public abstract DateTime ExpirationDate { get; }
    public abstract string ExpiresString { get; }
    public abstract string FeatureName { get; }
    public abstract string FeatureVersion { get; }
    public abstract bool IsFeatureTimeTamper { get; }
    public abstract bool IsFeatureTimeTampered { get; set; }
    public abstract bool IsGrace { get; }
    public abstract bool IsStandAlone { get; }
    public abstract bool IsTrial { get; }
    public abstract string LicenseModelSummary { get; }
    public abstract string LicenseModelType { get; set; }
    public abstract CompatibleLicensePacks CompatiblePacks { get; set; }
    public abstract RMSLicenseType LicenseType { get; }
    public abstract LicenseVersion LicenseVersion { get; }
    public abstract string LicenseHash { get; }

    /// <summary>
    /// Locking, logging and vendor details are internal, so only code in this assembly can read
    /// them.
    /// </summary>
    internal abstract Utils.LockSelectors LockingCriteria { get; }
    internal abstract LockingType LockingType { get; }
    internal abstract int LogEncryptionLevel { get; }
    internal abstract string PublicVendorInfo { get; }
    internal abstract string[] ServerLockingCriteria { get; }
    internal abstract DateTime StartDate { get; }
}
