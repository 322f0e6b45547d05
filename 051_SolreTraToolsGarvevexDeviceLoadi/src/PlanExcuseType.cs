/*
 * Bit flags naming why a device or file was not planned. The values are distinct powers of two, so
 * several can combine, for example DeviceReadError | NotNecessary = 4 + 256 = 260.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    [Flags]
    public enum PlanExcuseType
    {
        None = 0,
        Exception = 1,
        NotRequested = 2,
        DeviceReadError = 4,
        NoPackageForCurrentDeviceVersion = 8,
        NoPackageForTargetDeviceVersion = 16,
        NoPackageForFile = 32,
        UnsupportedForTarget = 64,
        NotApplicable = 128, // Example: AWC does not have drivers
        NotNecessary = 256,
        LicenseRequirementMiss = 512,
        IncompatibleFileType = 1024,
        IncompatibleFileSize = 2048,
        InvalidPackageData = 4096,
        RequiredFileFailed   = 8192,
        RequestConflict = 16384, // Cannot compress and unpack
        ModelNameMismatch = 32768,
        UnsupportedOption = 65536,
        MissingOtherPackage = 131072,
        Excluded = 262144,
        DeviceNotReady = 524288,
        /// <summary>
        /// An alias with the same value as IncompatibleFileType (1024), not a separate bit.
        /// </summary>
        InvalidStates = IncompatibleFileType,
    }
}
