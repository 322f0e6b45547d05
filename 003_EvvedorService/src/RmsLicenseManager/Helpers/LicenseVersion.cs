/*
 * Sentinel RMS license format versions stored as uint. Most are built by shifting parts into bit
 * fields; for example, VLS_LICENSE_VERSION_823 is 1<<27 | 2<<20 | 3<<16 = 136511488. LATEST shares
 * the value of VLS_LICENSE_VERSION_850.
 */
namespace Evvedor.Service.RmsLicenseManager.Helpers;

public enum LicenseVersion : uint
{
    VLS_LICENSE_VERSION_700 = (7 << 24),
    VLS_LICENSE_VERSION_730 = (7 << 24) | (3 << 16),
    VLS_LICENSE_VERSION_7301 = (7 << 24) | (3 << 16) | (1 << 0),
    VLS_LICENSE_VERSION_800 = (1 << 27),
    VLS_LICENSE_VERSION_810 = (1 << 27) | (1 << 20),
    VLS_LICENSE_VERSION_823 = (1 << 27) | (2 << 20) | (3 << 16),
    VLS_LICENSE_VERSION_840 = (1 << 27) | (4 << 20) | (0 << 16),
    VLS_LICENSE_VERSION_850 = (1 << 27) | (5 << 20) | (0 << 16),
    VLS_LICENSE_VERSION_860 = 141460608,
    VLS_LICENSE_VERSION_900 = 142460608,
    VLS_LICENSE_VERSION_LATEST = VLS_LICENSE_VERSION_850,
    /// <summary>
    /// All 32 bits set marks an undefined version, and 0 marks one that is too old.
    /// </summary>
    VLS_LICENSE_VERSION_NOT_DEFINED = 0xffffffff,
    VLS_LICENSE_VERSION_TOO_OLD = 0
}
