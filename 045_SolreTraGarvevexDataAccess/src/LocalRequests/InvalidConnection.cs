using SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// A connection whose swimlane differs from the swimlane of a block it connects.
    /// </summary>
    class InvalidConnection
    {
        /// <summary>
        /// The connection whose swimlane disagrees with the block's swimlane.
        /// </summary>
        public Connection Connection { get; set; }
        /// <summary>
        /// The first active child block found at either end of the connection with a different
        /// swimlane.
        /// </summary>
        public Block Block { get; set; }
    }
}
