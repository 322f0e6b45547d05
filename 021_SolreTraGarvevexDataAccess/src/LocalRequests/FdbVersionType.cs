/*
 * Kinds of FDB version, numbered 0 to 3 by declaration order.
 */
namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
	public enum FdbVersionType
	{
		METADATA_VERSION,
		ACS_VERSION,
		DMCS_VERSION,
		SCHEMA_VERSION
	}
}
