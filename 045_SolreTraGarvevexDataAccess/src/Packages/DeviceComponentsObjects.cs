/*
 * Enumerates package install states, validation states and types. The install states start at 1.
 */
namespace SolreTra.Garvevex.DataAccess.Packages
{
	public enum PackageInstallState {
		UNKNOWN = 1,
		NOT_INSTALLED,
		IGNORED,
		INSTALLED
	}

	public enum PackageValidationState {
		VALID,
		INVALID,
		REQUIRES_VALIDATION
	}

	public enum PackageType {
		ReleaseMode
	}
}
