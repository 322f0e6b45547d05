using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using Object = SolreTra.Tools.Garvevex.Objects.Object;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	/// <summary>
	/// Class used to create and maintain a sequence graph for a diagram.
	/// </summary>
	internal class SequenceGraph
	{
		/// <summary>
		/// General blocks are sorted in data-flow order; feedback blocks live in separate graphs so
		/// their loops never make the main sort fail.
		/// </summary>
		private Graph<Object> BlockGraph { get; } = new Graph<Object>();
		private Graph<Object> LastValuesGraph { get; } = new Graph<Object>();
		private Graph<Object> StateSectionsGraph { get; } = new Graph<Object>();
		private Graph<Object> StateSectionLastValuesGraph { get; } = new Graph<Object>();
		private List<Object> InputBlocks { get; } = new List<Object>();
		private List<Object> OutputBlocks { get; } = new List<Object>();
		private Object StateBlock { get; set; }
		private Object DiagramObject { get; }
		/// <summary>
		/// Fixed at construction, so state-section categorisation never changes for the lifetime of
		/// this graph.
		/// </summary>
		private bool IsHybrid { get; }
		private bool DelayUpdates;

		/// <summary>
		/// Create a sequence graph with the specified diagram.
		/// </summary>
		/// <param name="diagram">
		/// The diagram graph that is being managed.
		/// </param>
		public SequenceGraph(Diagram diagram)
		{
			DiagramObject = diagram.Object;
			IsHybrid = diagram.IsHybridActivity;
		}

		/// <summary>
		/// Add the specified block to the graph system.
		/// </summary>
		/// <param name="block">
		/// The block that is being added to the diagram.
		/// </param>
		public void AddBlock(Block block)
		{
			var category = GetCategory(block);
			switch (category)
			{
				case BlockCategory.GeneralBlock:
					BlockGraph.Add(block.Object);
					break;
				case BlockCategory.BlockInStateSection:
					StateSectionsGraph.Add(block.Object);
					break;
				case BlockCategory.StateBlock:
					StateBlock = block.Object;
					break;
				case BlockCategory.LastValue:
					LastValuesGraph.Add(block.Object);
					break;
				case BlockCategory.LastValueInStateSection:
					StateSectionLastValuesGraph.Add(block.Object);
					break;
				case BlockCategory.Input:
					InputBlocks.Add(block.Object);
					break;
				case BlockCategory.Output:
					OutputBlocks.Add(block.Object);
					break;
				default:
					throw new InvalidProgramLocationException("Unexpected value for BlockCategory: " + category.AsString());
			}
		}

		/// <summary>
		/// Add a connection between the two specified blocks.
		/// </summary>
		/// <param name="source">
		/// The block that is being used as the data source.
		/// </param>
		/// <param name="destination">
		/// The block that is receiving data
		/// </param>
		public void Connect(Block source, Block destination)
		{
			var sourceCategory = GetCategory(source);
			var destinationCategory = GetCategory(destination);
			// Links that cross categories are dropped, so no graph ever holds an edge to a node it
			// does not contain.
			if (sourceCategory != destinationCategory) return;

			switch (sourceCategory)
			{
				case BlockCategory.GeneralBlock:
					BlockGraph.Connect(source.Object, destination.Object);
					break;
				case BlockCategory.BlockInStateSection:
					StateSectionsGraph.Connect(source.Object, destination.Object);
					break;
				case BlockCategory.LastValue:
					// Last-value edges are stored reversed, so a last-value block sorts before the
					// blocks that feed it.
					LastValuesGraph.Connect(destination.Object, source.Object);
					break;
				case BlockCategory.LastValueInStateSection:
					StateSectionLastValuesGraph.Connect(destination.Object, source.Object);
					break;
			}
		}

		/// <summary>
		/// Remove the specified block from the graph system.
		/// </summary>
		/// <param name="block">
		/// The block that is to be removed.
		/// </param>
		public void RemoveBlock(Block block)
		{
			var category = GetCategory(block); 
			switch (category)
			{
				case BlockCategory.GeneralBlock:
					BlockGraph.Remove(block.Object);
					break;
				case BlockCategory.BlockInStateSection:
					StateSectionsGraph.Remove(block.Object);
					break;
				case BlockCategory.StateBlock:
					// Only clears the stored state block when it is the one being removed, so
					// removing a stale copy keeps the current one.
					if (StateBlock == block.Object) StateBlock = null;
					break;
				case BlockCategory.LastValue:
					LastValuesGraph.Remove(block.Object);
					break;
				case BlockCategory.LastValueInStateSection:
					StateSectionLastValuesGraph.Remove(block.Object);
					break;
				case BlockCategory.Input:
					InputBlocks.Remove(block.Object);
					break;
				case BlockCategory.Output:
					OutputBlocks.Remove(block.Object);
					break;
				default:
					throw new InvalidProgramLocationException("Unexpected value for BlockCategory: " + category.AsString());
			}
		}

		/// <summary>
		/// Remove a connection between the two specified blocks.
		/// </summary>
		/// <param name="source">
		/// The block that is being used as the data source.
		/// </param>
		/// <param name="destination">
		/// The block that is receiving data
		/// </param>
		public void Disconnect(Block source, Block destination)
		{
			var sourceCategory = GetCategory(source);
			var destinationCategory = GetCategory(destination);
			if (sourceCategory != destinationCategory) return;

			switch (sourceCategory)
			{
				case BlockCategory.GeneralBlock:
					BlockGraph.Disconnect(source.Object, destination.Object);
					break;
				case BlockCategory.BlockInStateSection:
					StateSectionsGraph.Disconnect(source.Object, destination.Object);
					break;
				case BlockCategory.LastValue:
					LastValuesGraph.Disconnect(destination.Object, source.Object);
					break;
				case BlockCategory.LastValueInStateSection:
					StateSectionLastValuesGraph.Disconnect(destination.Object, source.Object);
					break;
			}
		}

		/// <summary>
		/// Determine in which graph the specified block will be stored.
		/// </summary>
		/// <param name="block">
		/// The block that is being categorized.
		/// </param>
		/// <returns>
		/// An enumeration member defining which graph this block can be stored within.
		/// </returns>
		private BlockCategory GetCategory(Block block)
		{
			var classId = block.Object.ClassId;

			// Only a state block whose SwitchTo is StateDefault counts as the state block; a
			// missing property or value is treated as zero and compared instead.
			if (classId == ClassSet.StateBlock && (block.Object.Properties[AttributeSet.SwitchTo]?.AsEnum()?.Value.Member.OnNull((ushort)0).ToAttributeSet()) == AttributeSet.StateDefault) return BlockCategory.StateBlock;
			else if (classId.IsInputBlockClass() || classId == ClassSet.AnalogFeedback) return BlockCategory.Input;
			else if (classId.IsOutputBlockClass() || classId == ClassSet.BinaryFeedback) return BlockCategory.Output;
			else if (classId == ClassSet.MultistateFeedback)
			{
				if (IsHybrid)
				{
					// Multistate feedback outside a swimlane, or in a non-hybrid diagram, falls
					// back to the main last-value graph.
					if (block.Swimlane != null) return BlockCategory.LastValueInStateSection;
				}
				return BlockCategory.LastValue;
			}
			else if (IsHybrid)
			{
				if (block.Swimlane != null) return BlockCategory.BlockInStateSection;
			}
			return BlockCategory.GeneralBlock;
		}

		/// <summary>
		/// Set up a sequence update delay while running the specified action. These delays allow
		/// a user to create the graph without wasting processing power on each step. The updates 
		/// will not delay indefinately, however, and the user will need to use the standard update 
		/// interface to update the final results if this delay is desired.
		/// </summary>
		/// <param name="action">
		/// The action that should be run while updates are delayed.
		/// </param>
		public void IgnoreSequenceOrderChanges(Action action)
		{
			// The previous flag is restored rather than cleared, so nested calls keep delaying
			// until the outermost one ends.
			var oldDelayUpdates = DelayUpdates;
			try
			{
				DelayUpdates = true;
				action();
			}
			finally { DelayUpdates = oldDelayUpdates; }
		}

		/// <summary>
		/// Update the sequence update property on the diagram.
		/// </summary>
		/// <returns>
		/// A boolean set to true when the stored sequence order was set to the most current values.
		/// This may return false if the graphs couldn't be properly sorted, in which case, this
		/// command had no effect (as denoted by the false return value).
		/// </returns>
		public bool UpdateSequenceOrder()
		{
			// If we have opted to delay updates, report success without updating.
			if (DelayUpdates) return true;

			var sequenceOrderProperty = DiagramObject.Properties[AttributeSet.SequenceOrder].AsArray();
			// The property is cleared before any sort, so a false return always leaves the
			// sequence order empty.
			sequenceOrderProperty.ClearToDefault();
			List<Object> mainBlockList = null;
			List<Object> lastValueList = null;
			List<Object> sectionBlockList = null;
			List<Object> sectionLastValueList = null;

			// Any cycle fails the whole update. A hybrid diagram also needs a state block;
			// non-hybrid diagrams skip both section graphs, leaving their lists null.
			if (!(BlockGraph.TopologicalSort(out mainBlockList)
				&& LastValuesGraph.TopologicalSort(out lastValueList)
				&& (!IsHybrid || StateBlock != null)
				&& (!IsHybrid || StateSectionsGraph.TopologicalSort(out sectionBlockList))
				&& (!IsHybrid || StateSectionLastValuesGraph.TopologicalSort(out sectionLastValueList)))) return false;

			// The state block runs after every general block, and before all state-section blocks.
			if (StateBlock != null) mainBlockList.Add(StateBlock);

			var blockIndices = new OneToOneDictionary<BACoid, int>();

			bool AddSequenceOrderEntry(Object blockObject, OneToOneDictionary<BACoid, int> blockList)
			{
				if (!blockList.TryGetValue(blockObject.ObjectIdentifier, out var index)) return false;
				sequenceOrderProperty.Items.Add();
				sequenceOrderProperty.Items[sequenceOrderProperty.Items.Count - 1].AsUnsignedShort().Value = (ushort)index;
				return true;
			}

			bool AddBlocks(IEnumerable<Object> blocks)
			{
				if (blocks == null) return true;
				foreach (var block in blocks)
				{
					if (!AddSequenceOrderEntry(block, blockIndices)) return false;
				}
				return true;
			}

			var blocksArray = DiagramObject.Properties[AttributeSet.Blocks].AsArray();
			var blockCount = blocksArray.Items.Count;
			for (int i = 0; i < blockCount; i++)
			{
				// Sequence entries are positions in the Blocks array, e.g. the third listed block
				// is written as 2.
				blockIndices.Add(blocksArray.Items[i].AsBACoid().Value, i);
			}

			// Execution order: last values, inputs, general blocks with the state block, section
			// last values, section blocks, outputs. A block missing from Blocks stops the update.
			var allBlocksAdded = AddBlocks(lastValueList)
				&& AddBlocks(InputBlocks)
				&& AddBlocks(mainBlockList)
				&& AddBlocks(sectionLastValueList)
				&& AddBlocks(sectionBlockList)
				&& AddBlocks(OutputBlocks);

			if (!allBlocksAdded) sequenceOrderProperty.ClearToDefault();
			return allBlocksAdded;
		}

		/// <summary>
		/// Define the different ways a block can be categorized.
		/// </summary>
		private enum BlockCategory
		{
			GeneralBlock,
			BlockInStateSection,
			StateBlock,
			LastValue,
			LastValueInStateSection,
			Input,
			Output,
		}
	}
}
