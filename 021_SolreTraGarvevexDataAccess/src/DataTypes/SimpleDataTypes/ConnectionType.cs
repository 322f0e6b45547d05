/*
 * Kinds of connection, stored as ushort values 0 to 2.
 */
namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
	public enum ConnectionType : ushort
	{
		Normal = 0,

		Feedback = 1,

		Passthru = 2
	}
}
