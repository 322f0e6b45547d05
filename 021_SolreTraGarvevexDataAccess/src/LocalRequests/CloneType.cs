/*
 * Clone modes passed to FDBCloneGarvevexItem, numbered 1 to 4.
 */
namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
	public enum CloneType
	{
		PassBACoid = 0x01,
		PassBACoidAndRef = 0x02,
		PassNone = 0x03,
		PassRef = 0x04
	}
}
