namespace Evvedor.Service.Constants.Enum;

/// <summary>
/// Numbering starts at 1, so default(LicenseStatus) is 0, which has no named member. The numbers
/// are explicit, so reordering members keeps each one's value.
/// </summary>
public enum LicenseStatus
{
	Licensed = 1,
	Unlicensed = 2,
	Expired = 3,
	grace = 4,
	trial = 5,
	commerce = 6,
	perpetual = 7,
	tech = 8,
    demo  = 9,
	Failed = 10,
	Invalid = 11,
	NotLicensed = 12,
	Removed = 13,
	Uninstalled = 14,
	// The NextGen API's names: it takes LICENSE_ENABLED for what IsLicenseActive returns when licensed.
	LICENSE_ENABLED = Licensed,
	LICENSE_NOT_AVAILABLE = 15,
	LICENSE_EXPIRED = 16
}
