/*
 * Pairs a connection with the child block whose swimlane conflicts with it.
 */
namespace SolreTra.Garvevex.DataAccess.LocalRequests {
		using SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes;

		internal class InvalidConnection{
				public Connection Connection { get; set; }
				public Block Block { get; set; }
		}
}
