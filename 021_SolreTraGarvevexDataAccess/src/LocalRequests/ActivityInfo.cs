/*
 * Holds an activity's blocks and connections and classifies those connections.
 * GetInvalidConnections pairs each connection with the first swimlane-assigned child block it
 * touches in another swimlane. DetermineConnectionType finds both endpoint blocks through
 * GetConnectedBlocks and labels the connection Normal, Passthru or Feedback.
 */
using System.Collections.Generic;

using SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes;
using System.Linq;

namespace SolreTra.Garvevex.DataAccess.LocalRequests {
    using Connection = SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes.Connection;

		/// <summary>
		/// Activity related info
		/// </summary>
		internal class ActivityInfo {

				public IEnumerable<InvalidConnection> GetInvalidConnections(){

						// Blocks in swimlane -1 are skipped, so they never produce an invalid
						// pair. ToList runs the filter once rather than once per connection.
						var childBlocks = ChildBlocks.Where(childBlock => childBlock.Swimlane != - 1).ToList();

						foreach(var connection in Connections){
								foreach(var block in childBlocks){

										if((connection.SourceBlockIndex == block.Index ||
										    connection.DestinationBlockIndex == block.Index) &&
										   (connection.Swimlane != block.Swimlane)){

												yield return new InvalidConnection {
														Connection = connection ,
														Block = block ,
												};

												// Stops at the first mismatch, so each connection is
												// reported at most once, even when both of its
												// endpoints conflict.
												break;
										}
								}
						}
						yield break;
				}

				public ConnectionType DetermineConnectionType(Connection connection){

						Block sourceBlock;
						Block destinationBlock;

						GetConnectedBlocks(connection,out sourceBlock, out destinationBlock);

						// If a connection's index matches no child block, it falls back to Normal.
						if(sourceBlock == null || destinationBlock == null)
								return ConnectionType.Normal;

						if(sourceBlock.IsInputType && destinationBlock.IsOutputType){
								return ConnectionType.Passthru;
						}

						// Reached only after the Passthru test fails; any connection leaving an
						// output block then counts as Feedback.
						if(sourceBlock.IsOutputType){
								return ConnectionType.Feedback;
						}

						return ConnectionType.Normal;

				}

				private void GetConnectedBlocks(Connection connection, out Block sourceBlock, out Block destinationBlock){

						sourceBlock = null;
						destinationBlock = null;

						foreach(var block in ChildBlocks){
								if (block.Index == connection.SourceBlockIndex)
								{
										sourceBlock = block;
								}
								if (block.Index == connection.DestinationBlockIndex){
										destinationBlock = block;
								}
								// Ends the scan once both ends are found; equal source and
								// destination indexes resolve to the same block.
								if(sourceBlock != null && destinationBlock != null)
										break;
						}
				}


				public Block Block { get; set; }
				public List<Block> ChildBlocks { get; set; }
				public List<BlockSwimlane> BlockSwimlanes { get; set; }
				public List<ConnectionSwimlane> ConnectionSwimlanes { get; set; }
				public List<BacOId> BlockList { get; set; }
				public List<Connection> Connections { get; set; }
				public bool IsHybrid { get; set; }
		}
}
