/*
 * Three implicit values from zero; default(GraceStatus) is NotAvailable.
 */
namespace Evvedor.Service.Constants.Enum;

public enum GraceStatus
{
	NotAvailable,
	Available,
	Used
}
