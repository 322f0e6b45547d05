/*
 * Holds one activity's block, child blocks, swimlanes and connections, and answers two questions
 * about the connections by matching their source and destination indexes against the child blocks:
 * which connections sit on a different swimlane than a child block they touch, and whether a
 * connection is normal, passthru or feedback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Class to hold activity information.
    /// </summary>
    class ActivityInfo
    {
        public Block Block { get; set; }
        public List<Block> ChildBlocks { get; set; }
        public List<BlockSwimlane> BlockSwimlanes { get; set; }
        public List<ConnectionSwimlane> ConnectionSwimlanes { get; set; }
        public List<BacOId> BlockList { get; set; }
        public List<Connection> Connections { get; set; }
        public bool IsHybrid { get; set; }

        /// <summary>
        /// Lazily yields, per connection, the first active child block that matches either end of
        /// the connection but lies on another swimlane. For example, a lane-2 connection from block
        /// 5 to block 7, with block 5 on lane 3, yields (connection, block 5) and the scan of that
        /// connection stops there.
        /// </summary>
        public IEnumerable<InvalidConnection> GetInvalidConnections()
        {
            // no child block is on lane -1 so no need to check -1
            var activeChildBlocks = ChildBlocks.Where(childBlock => childBlock.Swimlane != -1).ToList();

            foreach (var connection in Connections)
            {
                foreach (var childBlock in activeChildBlocks)
                {
                    if (connection.SourceBlockIndex != childBlock.Index &&
                        connection.DestinationBlockIndex != childBlock.Index) continue;

                    if (connection.Swimlane == childBlock.Swimlane) continue;

                    yield return new InvalidConnection { Connection = connection, Block = childBlock };
                    break; // assumption: block and connection can only have one invalid reason
                }
            }
        }

        /// <summary>
        /// If either end is not among the child blocks, the result is Normal. The passthru test
        /// runs before the feedback test, so an input-typed source feeding an output-typed
        /// destination is Passthru even when the source is also output-typed.
        /// </summary>
        public ConnectionType DetermineConnectionType(Connection connection)
        {
            GetConnectedBlocks(connection, out Block sourceBlock, out Block destinationBlock);

            if (sourceBlock is null || destinationBlock is null)
                return ConnectionType.Normal;

            if (sourceBlock.IsInputType && destinationBlock.IsOutputType)
                return ConnectionType.Passthru;

            if (sourceBlock.IsOutputType)
                return ConnectionType.Feedback;

            return ConnectionType.Normal;
        }

        /// <summary>
        /// Either out block stays null when no child block has the matching index. When the source
        /// and destination indexes are equal, the same block fills both.
        /// </summary>
        private void GetConnectedBlocks(Connection connection, out Block sourceBlock, out Block destinationBlock)
        {
            sourceBlock = null;
            destinationBlock = null;

            foreach (var currentBlock in ChildBlocks)
            {
                if (currentBlock.Index == connection.SourceBlockIndex)
                    sourceBlock = currentBlock;

                if (currentBlock.Index == connection.DestinationBlockIndex)
                    destinationBlock = currentBlock;

                // Scanning stops once both ends are found, so a later block with a duplicate index
                // is never seen.
                if (sourceBlock != null && destinationBlock != null)
                    return;
            }
        }
    }
}
