/*
 * Two implicit values; NotAvailable is zero, so default instances read NotAvailable.
 */
namespace Evvedor.Service.Constants.Enum;

public enum LicenseHistoryStatus
{
	NotAvailable,
	Available
}
