using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Useful.Exceptions;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using BACoid = SolreTra.Tools.Garvevex.Objects.BACoid;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    /// <summary>
    /// This is the general representation of a block.
    /// This is one block in a controller diagram.
    /// </summary>
    public class Block {
        /// <summary>
        /// This is an enumerable list of <see cref="Connection"/>s coming into or out of this <see cref="Block"/>.
        /// </summary>
        /// <remarks>
        /// This class uses the <see cref="Diagram"/> embedded in this <see cref="Block"/> in order to populate the
        /// list; per specification, Garvevex <see href="InputPorts">Input Ports</see> and Garvevex
        /// <see href="OutputPorts">Output Ports</see> cannot have two connections, therefore this list enumerates the
        /// active <see cref="Connection"/>s.
        /// If the <see cref="Diagram"/> is sorting this by swimlane (check <see cref="Diagram.IsHybridActivity"/>), use the
        /// <see cref="Connection.Swimlane"/> to understand which swimlane this connection is in.
        /// </remarks>
        public ConnectionsList Connections {
            get {
                // The factory delegate is assigned only by ConnectionsList's static constructor,
                // because that class keeps its constructor private. Running the static constructor
                // here ensures the delegate is set before the first call. Each call returns a new
                // live view that re-reads the diagram every time it is enumerated.
                if (newConnectionsList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(ConnectionsList).TypeHandle);
                }
                return newConnectionsList(this, ConnectionDirection.All);
            }
        }

        /// <summary>
        /// This is an enumerable list of <see cref="Connection"/>s flowing out of this <see cref="Block"/>.
        /// </summary>
        /// <remarks>
        /// This class uses the <see cref="Diagram"/> embedded in this <see cref="Block"/> in order to populate the
        /// list; per specification, Garvevex <see href="OutputPorts">Output Ports</see> cannot have two connections,
        /// therefore this list enumerates the active <see cref="Connection"/>s.
        /// If the <see cref="Diagram"/> is sorting this by swimlane (check <see cref="Diagram.IsHybridActivity"/>), use the
        /// <see cref="Connection.Swimlane"/> to understand which swimlane this connection is in.
        /// </remarks>
        public ConnectionsList OutgoingConnections {
            get {
                if (newConnectionsList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(ConnectionsList).TypeHandle);
                }
                return newConnectionsList(this, ConnectionDirection.Outgoing);
            }
        }

        /// <summary>
        /// This is an enumerable list of <see cref="Connection"/>s flowing into this <see cref="Block"/>.
        /// </summary>
        /// <remarks>
        /// This class uses the <see cref="Diagram"/> embedded in this <see cref="Block"/> in order to populate the
        /// list; per specification, Garvevex <see href="InputPorts">Input Ports</see> cannot have two connections,
        /// therefore this list enumerates the active <see cref="Connection"/>s.
        /// If the <see cref="Diagram"/> is sorting this by swimlane (check <see cref="Diagram.IsHybridActivity"/>), use the
        /// <see cref="Connection.Swimlane"/> to understand which swimlane this connection is in.
        /// </remarks>
        public ConnectionsList IncomingConnections {
            get {
                if (newConnectionsList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(ConnectionsList).TypeHandle);
                }
                return newConnectionsList(this, ConnectionDirection.Incoming);
            }
        }

        /// <summary>
        /// This is the diagram I live in.
        /// </summary>
        public Diagram Diagram { get; }

        /// <summary>
        /// This is the object that represents this Block.
        /// </summary>
        public Object Object { get; }

        /// <summary>
        /// This is the collection of all
        /// <see cref="Port">Input and Output Ports (<see href="InputPorts"><c>Input Ports</c></see>,
        /// <see href="OutputPorts"><c>Output Ports</c></see>)</see>.
        /// </summary>
        public PortList Ports {
            get {
                // This uses the same pattern as the connection lists: PortList's static
                // constructor assigns newPortList, so it is run first if the delegate is still
                // null.
                if (newPortList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }
                return newPortList(this, PortTypeFilter.All);
            }
        }

        /// <summary>
        /// This is the collection of all <see cref="Port">Input Ports</see>, if there are any.
        /// </summary>
        public PortList InputPorts {
            get {
                if (newPortList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }
                return newPortList(this, PortTypeFilter.Input);
            }
        }

        /// <summary>
        /// This is the collection of all <see cref="Port">Output Ports</see>, if there are any.
        /// </summary>
        public PortList OutputPorts {
            get {
                if (newPortList == null) {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }
                return newPortList(this, PortTypeFilter.Output);
            }
        }

        /// <summary>
        /// <para>
        /// This will always return the enumeration value this block is in, in the Activity Diagram/Block proper as
        /// determined by the <see cref="Diagram.StateBlock"/>.  It the <see cref="Diagram"/> is not hybrid, this
        /// will always return <see langword="null"/>.
        /// </para>
        /// <para>On the other hand, <see cref="Swimlane"/> is for visual sorting only!  It will also return values if
        /// the <see cref="Diagram"/> is hybrid.  It may return a value even if this <see cref="StateSet"/> returns
        /// <see langword="null"/>.
        /// </para>
        /// </summary>
        public Enum? StateSet { get { return Diagram.StateBlock?.Object.Properties[AttributeSet.stateSet].AsEnum().Value; } }

        /// <summary>
        /// Retrieves the property handler in the block list that this block is in, for the
        /// <see cref="Diagram.StateBlock"/>.
        /// If the block isn't in the list, this returns null.
        /// </summary>
        /// <remarks>Same as <see cref="Swimlane"/>; there's no difference in value.</remarks>
        private EnumerationPropertyHandler SwimlaneProperty {
            get {
                // Non-hybrid diagrams have no swimlanes, so Swimlane and SwimlaneText are always
                // null for them.
                if (!Diagram.IsHybridActivity)
                { return null; }

                // Cached because BlockIndex searches the block list, and the predicate runs once
                // per lane.
                ushort currentBlockIndex = BlockIndex;
                // Lanes are matched by membership, and the first lane whose Members list contains
                // this block's index is used. If no lane matches, IndexOf gives -1 and the
                // property returns null.
                var index = Object.Parent.Properties[AttributeSet.stateBlockList]
                                   .AsListOf().Items
                                   .IndexOf(laneHandler => ((GenericStructPropertyHandler)laneHandler.AsStruct())
                                       .Items[ComplexAttributes.ActivitySequencer.StateBlockList.Members]
                                       .AsListOf().Items.Contains(currentBlockIndex));
                if (index < 0)
                { return null; }

                return ((GenericListPropertyHandler)Object.Parent.Properties[AttributeSet.stateBlockList]
                                       .AsListOf()).Items[index].AsStruct()
                               .Items[ComplexAttributes.ActivitySequencer.StateBlockList.State].AsEnum();
            }
        }

        /// <summary>
        /// This is the PPCS Folder that this block is in.
        /// </summary>
        /// <remarks>
        /// Does not include the CPB ObjectID folder set.
        /// </remarks>
        public FolderNameSet Folder {
            get {
                // blockPositionList is parallel to blockList, so the block's entry is at
                // BlockIndex. The stored ushort category is cast straight to FolderNameSet with no
                // range check.
                return (FolderNameSet)Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items[BlockIndex]
                                             .AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.Category]
                                             .AsUnsignedShort().Value;
            }
            set {
                Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items[BlockIndex].AsStruct()
                       .Items[ComplexAttributes.ActivitySequencer.BlockPositionList.Category].AsUnsignedShort()
                       .Value = (ushort)value;
            }
        }

        /// <summary>
        /// <para>
        /// This will retrieve the swimlane name, if there is enumeration text; this is just the same value as
        /// <see cref="Swimlane"/>.<see cref="AdvancedObjectsExtensions.Text">Text</see>.
        /// </para>
        /// <para>This is for visual sorting only.  It only returns values if the <see cref="Diagram"/> is
        /// hybrid.  It may return a value even if <see cref="StateSet"/> returns <see langword="null"/>.
        /// </para>
        /// </summary>
        public string SwimlaneText {
            get { return SwimlaneProperty?.Text; }
        }

        /// <summary>
        /// <para>This will retrieve the <see cref="Enum"/> swimlane this block is located in, if any.
        /// This will always be <see langword="null"/> if the <see cref="Diagram"/> is not hybrid.
        /// </para>
        /// <para>This is for visual sorting only.  It may return a value even if <see cref="StateSet"/> returns
        /// <see langword="null"/>.
        /// </para>
        /// </summary>
        public Enum? Swimlane {
            get { return SwimlaneProperty?.Value; }
        }

        /// <summary>
        /// This is the offset, on the X axis, from the upper left-hand corner of this <see cref="Block"/> to the upper
        /// left hand corner of the <see cref="Diagram"/>'s Graph Fake Canvas.
        /// This does not, of itself, represent its position of an individual in a swimlane in a hybrid SA3 diagram, but
        /// rather the position of the block on the diagram.
        /// If the <see cref="Diagram"/> has an SA3, this is how far the <see cref="Block"/> is from the left-hand side
        /// of the Canvas.
        /// </summary>
        public float X {
            // Position entries share the block list's indexing. ElementAt takes an int, hence the
            // cast.
            get { return Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items.ElementAt((int)BlockIndex).AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.X].AsFloat().Value; }
            set { Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items.ElementAt((int)BlockIndex).AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.X].AsFloat().Value = value; }
        }

        /// <summary>
        /// This is the offset, on the Y axis, from the upper left-hand corner of this <see cref="Block"/> to the upper
        /// left-hand corner of the <see cref="Diagram"/>'s Graph Fake Canvas.
        /// This does not, of itself, represent its position of an individual in a swimlane in a hybrid SA3 diagram, but
        /// rather the position of the block on the diagram.
        /// If the <see cref="Diagram"/> has an SA3, this is how far the <see cref="Block"/> is from the top of the
        /// Canvas.  Remember, this is negative.
        /// </summary>
        public float Y {
            get { return Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items.ElementAt((int)BlockIndex).AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.Y].AsFloat().Value; }
            set { Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items.ElementAt((int)BlockIndex).AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.Y].AsFloat().Value = value; }
        }

        /// <summary>
        /// This is the index that should be used when saving Connection data into the Diagram that tells where the
        /// Port is attached.
        /// </summary>
        internal ushort BlockIndex {
            get {
                // This is a linear search of the parent's block list by ObjectIdentifier on every
                // access. The result is only valid until that list changes, so code that removes
                // or renumbers entries captures it first. It throws when the block is not in the
                // list.
                BACoid reference = Object.ObjectIdentifier;
                var referenceIndex = Object.Parent.Properties[AttributeSet.blockList].AsArray().Items.IndexOf(reference);
                if (referenceIndex < 0) {
                    throw new Exception("Unable to find the block in the block list.");
                }
                return (ushort)referenceIndex;
            }
        }

        /// <summary>
        /// Indicates whether this block is an input block.
        /// This is different from Hardware Input as an "input" is essentially something that has
        /// an "exposeForConnection" property, and may not necessarily be an actual hardware I/O.
        /// </summary>
        internal bool IsInput { get { return Object.ClassId.IsInputBlockClass(); } }

        /// <summary>
        /// Indicates whether this block is an output block.
        /// This is different from Hardware Output as an "output" is essentially something that has
        /// an "exposeForConnection" property, and may not necessarily be an actual hardware I/O.
        /// </summary>
        internal bool IsOutput { get { return Object.ClassId.IsOutputBlockClass(); } }

        /// <summary>
        /// This is the instance of the object.
        /// </summary>
        /// <remarks>
        /// It's possible that this block isn't the same after setting the instance!  This is because
        /// different instances of the same block in the same diagram are deemed the same block type, but
        /// have a different BACoid.
        /// </remarks>
        public int Instance {
            get { return Object.Instance; }
            set {
                // BlockIndex looks the block up by its current ObjectIdentifier, so it is read
                // before the instance changes. Once the instance changes, the list still holds the
                // old identifier, the new one would not be found, and BlockIndex would throw.
                var index = BlockIndex;
                Object.Instance = value;
                // The new identifier goes into the same slot, so the block keeps its index and all
                // position, swimlane and connection entries that refer to it stay valid.
                Diagram.Object.Properties[AttributeSet.blockList].AsArray().Items[index].Value = Object.ObjectIdentifier;
            }
        }

        /// <summary>
        /// Deletes the Block from the model; handles the reference arrays and sequence, and location lists
        /// appropriately.
        /// </summary>
        public void Delete() {
            // Calling Delete on an already deleted object does nothing.
            if (Object.Deleted) { return; }

            // A port object can also sit on the diagram as a block of its own. The owning block's
            // matching port, found by Reference, is cleaned up first. First throws if the parent
            // block has no port with this Reference.
            if (Port.IsValidPortClass(Object.ClassId)) {
                // This is likely a Port (via AddPort()) being called after this was created (via
                // Diagram.AddObjectToDiagram()).  This needs to cleanly up the connected Reference block.
                var block = Object.Parent.AsBlock();
                if (block != null) {
                    block.Ports.First(p => p.Object.Reference == Object.Reference).Cleanup();
                }
            }

            var sequenceGraph = Diagram.SequenceGraph;
            // The order this occurs in is critical!
            // 1. Move through the connections; clean up Index arrays, Port (Property) instances and Connection
            //    references (only need to delete the first "from" and "to" indices).
            sequenceGraph.IgnoreSequenceOrderChanges(() => {
                // Connections is a lazy view over the connection list, and each Delete changes
                // that list, so it is copied with ToList before anything is deleted. Distinct
                // keeps the same connection from being deleted twice.
                Connections.Distinct().ToList()
                             .ForEach(c => c.Delete());
            });
            // 2. Remove from Sequence Order
            sequenceGraph.RemoveBlock(this);
            // 3. Clean up this block.  Just need to remove it from the Block Arrays (Index, BlockList,
            //    BlockPositionList, any associated swimlane lists/structs), and any class-specific cleanup
            //    (e.g. ControlPointPrimitive may have a Control in the Parent).
            PrepareForDeletion();
            // An override of PrepareForDeletion may already have deleted the object. In that case
            // the block arrays are left alone here.
            if (Object.Deleted) { return; }
            // The index is captured while the block is still in the block list. Every removal and
            // shift below uses this value, and after the block-list entry is gone BlockIndex could
            // no longer find this block and would throw.
            int index = BlockIndex;
            // Swimlane membership is removed while the block list is still untouched, because
            // Swimlane itself finds the block through BlockIndex.
            if (Diagram.IsHybridActivity) {
                if (Swimlane != null) {
                    int swimlaneIndex = -1;
                    ListOfPropertyHandler swimlaneHandler = null;
                    // Finds the lane whose State equals this block's swimlane. The callback
                    // returns false at the match to stop the walk there.
                    Object.Parent.Properties[AttributeSet.stateBlockList].AsListOf().Items.ForEach((lane, ph) => {
                        if (ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateBlockList.State].AsEnum().Value == Swimlane.Value) {
                            swimlaneIndex = lane;
                            swimlaneHandler = ph.AsStruct()
                                                .Items[ComplexAttributes.ActivitySequencer.StateBlockList.Members]
                                                .AsListOf();
                            return false;
                        }
                        return true;
                    });
                    // Swimlane returned a value, so a matching lane has to exist. A null here
                    // means the state block list disagrees with Swimlane.
                    swimlaneHandler.ThrowOnNull(() => new Exception(FormattingExtensions.FormatInvariant("State Blocks is missing an expected enumeration: {0}", Swimlane.Value.Member)));
                    int? swimlaneBlockIndex = null;
                    // Finds where this block's index sits among that lane's members.
                    swimlaneHandler.Items.ForEach((i, ph) => {
                        if (ph.AsUnsignedShort().Value == index) {
                            swimlaneBlockIndex = i;
                            return false;
                        }
                        return true;
                    });
                    swimlaneBlockIndex.ThrowOnNull(() => new Exception(FormattingExtensions.FormatInvariant("State Block for enumeration {0} is missing the expected block index: {1}", Swimlane.Value.Member, index)));
                    swimlaneHandler.Items.RemoveAt(swimlaneBlockIndex.Value);
                    // A lane left with no members is removed as well, so no empty swimlane entry
                    // remains.
                    if (swimlaneHandler.Count() == 0) {
                        Object.Parent.Properties[AttributeSet.stateBlockList].AsListOf().Items.RemoveAt(swimlaneIndex);
                    }
                }
            }
            // blockList and blockPositionList are parallel lists indexed by block index, so both
            // lose the same entry.
            Diagram.Object.Properties[AttributeSet.blockList].AsArray().Items.RemoveAt(index);
            Diagram.Object.Properties[AttributeSet.blockPositionList].AsListOf().Items.RemoveAt(index);
            var stateBlockListHandler = Diagram.Object.Properties[AttributeSet.stateBlockList].AsListOf();
            // Removing an entry moves every later block down by one, so stored member indices
            // above the removed one are decremented. For example, removing index 2 turns member 5
            // into 4 and leaves member 1 unchanged.
            for (uint i = 0; i < stateBlockListHandler.Count(); i++) {
                var rafs = stateBlockListHandler[(int)i].AsStruct()[ComplexAttributes.ActivitySequencer.StateBlockList.Members].AsListOf();
                for (uint k = 0; k < rafs.Count(); k++) {
                    var raf = rafs[(int)k].AsUnsignedShort();
                    if (raf.Value > index) {
                        raf.Value = (ushort)(raf.Value - 1);
                    }
                }
            }
            var indicesHandler = Diagram.Object.Properties[AttributeSet.connectionList].AsArray();
            // The same shift is applied to both endpoints of every remaining connection.
            // Connections touching this block were deleted in step 1, so no endpoint should still
            // hold the removed index.
            for (uint i = 0; i < indicesHandler.Count(); i++) {
                var index3Struct = indicesHandler[(int)i].AsStruct();
                if (index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value > index) {
                    index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value = (ushort)(index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value - 1); 
                }
                if (index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value > index) {
                    index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value = (ushort)(index3Struct[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value - 1);
                }
            }

            // This runs after all indices have been shifted, so the sequence order is updated
            // against the final block numbering.
            sequenceGraph.UpdateSequenceOrder();

            // The object is deleted last because every step above reads its identifier or its
            // parent.
            Object.Delete(clearReferences: true);
        }

        /// <summary>
        /// This is called after the connections and the sequence order are cleaned up, but before the Block arrays
        /// are updated.
        /// </summary>
        protected virtual void PrepareForDeletion() { }

        #region Construction, Creation
        /// <summary>
        /// Attaches this block to an existing diagram and block object.
        /// </summary>
        /// <param name="diagram">This is the diagram this block is located in.</param>
        /// <param name="blockObject">This is the block object this block is in.</param>
        protected Block(Diagram diagram, Object blockObject) {
            // Diagram and Object are fixed for the lifetime of the wrapper; every other member
            // reads live data through them.
            Diagram = diagram;
            Object = blockObject;
        }

        /// <summary>
        /// Gets a <see cref="Block"/> in a <see cref="Diagram"/>.
        /// </summary>
        /// <param name="diagram">A <see cref="Diagram"/>  object that contains the <see cref="Block"/>.</param>
        /// <param name="blockBacOId">
        /// A <see cref="Objects.BACoid"/> object identifying a <see cref="Block"/> within a <see cref="Diagram"/>.
        /// </param>
        /// <returns>The <see cref="Block"/> that matches the block ID.</returns>
        /// <remarks>
        /// Used internally and when adding new blocks to a <see cref="Diagram"/>.
        /// </remarks>
        internal static Block GetBlockInstance(Diagram diagram, BACoid blockBacOId) {
            // Returns null, rather than throwing, when the identifier is not in this diagram's
            // block list.
            if (!diagram.Object.Properties[AttributeSet.blockList].AsArray().Items.Contains(blockBacOId)) { return null; }
            var blockObject = diagram.Object.Objects[blockBacOId];
            return GetBlockInstanceHelper(diagram, blockObject);
        }

        /// <summary>
        /// Retrieves a specific <see cref="Block"/> instance from its index in the <see cref="Diagram"/>'s
        /// <see cref="Object">actual list</see> of blocks (during processing, not the index tracked by a "child" class
        /// instance).
        /// </summary>
        /// <param name="diagram">The diagram to retrieve the block from.</param>
        /// <param name="blockIndex">The block index</param>
        /// <exception cref="IndexOutOfRangeException">
        /// Thrown when <paramref name="blockIndex"/> is greater than the number of blocks in the diagram.
        /// </exception>
        /// <returns>A well-known Block object.</returns>
        internal static Block GetBlockInstance(Diagram diagram, ushort blockIndex) {
            // Throws when blockIndex is not a valid position in the block list.
            Ensure.IndexInCollection(parameterName: nameof(blockIndex), index: blockIndex, count: diagram.Object.Properties[AttributeSet.blockList].AsArray().Items.Count);
            var blockBacOId = diagram.Object.Properties[AttributeSet.blockList].AsArray().Items[blockIndex].AsBACoid().Value;
            var blockObject = diagram.Object.Objects[blockBacOId];
            return GetBlockInstanceHelper(diagram, blockObject);
        }

        private static Block GetBlockInstanceHelper(Diagram diagram, Object blockObject) {
            // A class ID with a registered subclass gets that subclass; any other gets a plain
            // Block. NonPublic binding is needed because block constructors are protected. The
            // subclass must declare a (Diagram, Object) constructor, or Activator throws.
            if (ReflectionCache.PrimitiveBlockTypes.TryGetValue(blockObject.ClassId, out Type t)) {
                return (Block)Activator.CreateInstance(t, BindingFlags.NonPublic | BindingFlags.Instance,
                    null,
                    new object[] { diagram, blockObject },
                    null);
            } else {
                return new Block(diagram, blockObject);
            }
        }
        #endregion Construction, Creation

        /// <summary>
        /// Adds a specific port of a given class to the block.
        /// </summary>
        /// <param name="portClass">
        /// Must be a class that <see cref="IsValidPortClass(ClassSet)">IsValidPortClass</see>.
        /// </param>
        /// <param name="portAttribute">The generic attribute of the class this port should be.</param>
        /// <param name="exposedForConnection">
        /// Whether this port should be exposed for connection to things like ControlPointPrimative's algorithm
        /// blocks.
        /// </param>
        /// <returns>The newly-created port, of class type <see cref="Port"/>.</returns>
        /// <exception cref="ArgumentException">
        /// <paramref name="portClass"/> is not <see cref="IsValidPortClass(ClassSet)"/>,
        /// <paramref name="portClass"/> is not <see cref="HelperExtensions.IsInputBlockClass(ClassSet)">input</see> or
        /// <see cref="HelperExtensions.IsOutputBlockClass(ClassSet)">output</see>, the <paramref name="portAttribute"/>
        /// does not exist within this block object type, or the property associated with the
        /// <paramref name="portAttribute"/> is not compatible with <paramref name="portClass"/>.
        /// </exception>
        public Port AddPort(ClassSet portClass, AttributeSet portAttribute, bool exposedForConnection = true) {
            // IsValidPortClass is virtual, so a subclass can narrow which port classes it accepts.
            if (!IsValidPortClass(portClass)) {
                throw new ArgumentException($"{portClass}({portClass.AsString()}) is not a valid port class.");
            }

            // Generic input and output port attributes are validated against the class's inputs or
            // outputs definition. Any other attribute is validated against its own definition.
            var attributeToCheck = portAttribute;
            if (portAttribute.IsInputPortAttribute()) {
                attributeToCheck = AttributeSet.inputs;
            } else if (portAttribute.IsOutputPortAttribute()) {
                attributeToCheck = AttributeSet.outputs;
            }

            var property = Object.Class.PropertyDefinitions.Properties.Where(x => x.Id == attributeToCheck).FirstOrDefault();
            if (property == null) {
                throw new ArgumentException($"{portAttribute}({portAttribute.AsString()}) is not a valid attribute for the block object");
            }

            // An input class needs a definition flagged Input, and an output class needs one
            // flagged KeyAttribute. An attribute already used by a port of the same direction
            // throws InvalidOperationException rather than ArgumentException.
            if (portClass.IsInputBlockClass()) {
                if (!property.Input.GetValueOrDefault()) {
                    throw new ArgumentException($"{portAttribute}({portAttribute.AsString()}) is not a valid input port attribute for the block object");
                }

                if (InputPorts.TryGetPort(portAttribute, out Port existingPort)) {
                    throw new InvalidOperationException($"{portAttribute}({portAttribute.AsString()}) is already used by another input ({existingPort.Object.Reference})");
                }
            } else if (portClass.IsOutputBlockClass()) {
                if (!property.KeyAttribute.GetValueOrDefault()) {
                    throw new ArgumentException($"{portAttribute}({portAttribute.AsString()}) is not a valid output port attribute for the block object");
                }

                if (OutputPorts.TryGetPort(portAttribute, out Port existingPort)) {
                    throw new InvalidOperationException($"{portAttribute}({portAttribute.AsString()}) is already used by another output ({existingPort.Object.Reference})");
                }
            } else {
                throw new ArgumentException($"{portClass}({portClass.AsString()}) is not a valid port class.");
            }

            // The port object is created as a child of this block, which is where PortList finds
            // ports.
            var portObject = Object.Add(portClass);
            portObject.Properties[AttributeSet.attribute].AsEnum().Value = new Enum((ushort)portAttribute);

            // Exposure is recorded by attribute in the block's exposedPorts array, not on the port
            // object.
            if (exposedForConnection) {
                Object.Properties[AttributeSet.exposedPorts].AsArray().Items.Add(new Enum((ushort)portAttribute));
            }

            var port = Port.GetPortInstance(block: this, portObject: portObject);
            // Defaults come from the definition validated above. For a generic attribute, that is
            // the inputs or outputs definition.
            port.SetDefaultPropertyValues(property);
            HandlePortAddition(port);

            // Only ControlPointPrimative blocks also place the port on their own diagram. It is
            // filed under DataInputs for an input port class and under DataOutputs
            // otherwise.
            if (Object.ClassId == ClassSet.ControlPointPrimative) {
                var folderNameSet = portClass.IsInputBlockClass() ? FolderNameSet.DataInputs : FolderNameSet.DataOutputs;
                AsDiagram().AddObjectToDiagram(port.Object, folderNameSet);
            }

            return port;
        }

        /// <summary>
        /// Adds a specific port of a given class to the block.
        /// </summary>
        /// <param name="portClass">
        /// Must be a class that <see cref="IsValidPortClass(ClassSet)">IsValidPortClass</see>.
        /// </param>
        /// <param name="exposedForConnection">
        /// Whether this port should be exposed for connection to things like ControlPointPrimative's algorithm
        /// blocks.
        /// </param>
        /// <returns>The newly-created port, of class type <see cref="Port"/>.</returns>
        /// <exception cref="ArgumentException">
        /// <paramref name="portClass"/> is not <see cref="HelperExtensions.IsInputBlockClass(ClassSet)">input</see> or
        /// <see cref="HelperExtensions.IsOutputBlockClass(ClassSet)">output</see>
        /// </exception>
        public Port AddPort(ClassSet portClass, bool exposedForConnection) {
            AttributeSet? portAttribute;
            if (portClass.IsInputBlockClass()) {
                portAttribute = GetAvailableIOPortAttribute(IOPortType.Input);
            } else if (portClass.IsOutputBlockClass()) {
                portAttribute = GetAvailableIOPortAttribute(IOPortType.Output);
            } else {
                throw new ArgumentException($"{portClass}({portClass.AsString()}) is not a valid port class.");
            }

            // GetAvailableIOPortAttribute returns null when the block already has 1000 generic
            // ports of that direction.
            if (portAttribute == null) {
                throw new InvalidOperationException($"No generic attribute ID was available for a {portClass} port.");
            }

            return AddPort(portClass, portAttribute.Value, exposedForConnection);
        }

        /// <summary>
        /// Retrieves the next available port attribute.
        /// </summary>
        /// <param name="portType">The port whose 'typical generic attribute' value should be retrieved.</param>
        /// <returns>
        /// The generic port attribute that should be used if this <see cref="Block"/> ever needs a new <paramref name="portType"/>
        /// port.
        /// </returns>
        /// <remarks>
        /// This is insufficient to tell whether this <see cref="Block"/> can have any more <paramref name="portType"/> ports,
        /// and should not be used for that.  This only indicates what the next attribute should be if more can be added.
        /// </remarks>
        internal AttributeSet? GetAvailableIOPortAttribute(IOPortType portType) {
            AttributeSet minimumPort;
            Port[] ports;
            if (portType == IOPortType.Input) {
                // Only ports that use generic port attributes are counted; ports bound to named
                // attributes are ignored. They are sorted highest first.
                ports = InputPorts.Where(x => x.GetAttribute().IsInputPortAttribute()).OrderByDescending(x => x.GetAttribute()).ToArray();
                // With no generic ports yet, the first one starts at the minimum of the range.
                if (!ports.Any()) { return AttributeSet.minimumInputPortValue; }
                minimumPort = AttributeSet.maximumInputPortValue;
            } else if (portType == IOPortType.Output) {
                ports = OutputPorts.Where(x => x.GetAttribute().IsOutputPortAttribute()).OrderByDescending(x => x.GetAttribute()).ToArray();
                if (!ports.Any()) { return AttributeSet.minimumOutputPortValue; }
                minimumPort = AttributeSet.maximumOutputPortValue;
            } else { throw new ArgumentOutOfRangeException(nameof(portType)); }

            // There is a hard cap of 1000 generic ports per direction. Null tells AddPort that
            // none can be added.
            if (ports.Length >= 1000) { return null; }

            // In the usual case the result is one above the current highest port. For example, if
            // the highest is minimum+2, this returns minimum+3.
            if (ports[0].GetAttribute() < minimumPort) { return (AttributeSet)((ushort)ports[0].GetAttribute() + 1); }

            // The highest port is not below the maximum, so the ports are walked downward from one
            // below it to find the first gap. With ports at maximum, maximum-1 and maximum-3, this
            // returns maximum-2. With no gap, it returns one below the lowest port.
            var expectedNumber = ((ushort)minimumPort - 1).ToAttributeSet();
            for (int i = 1; i < ports.Length; i++) {
                if (ports[i].GetAttribute() < expectedNumber) { return expectedNumber; }
                expectedNumber = ((ushort)expectedNumber - 1).ToAttributeSet();
            }

            return expectedNumber;
        }

        /// <summary>
        /// This goes through the <see cref="Block"/>'s <see cref="Object"/> and finds all relevant, exposed properties,
        /// and adds a relevant <see cref="Port"/> for each one.  For example, if this block has a Runtime float
        /// exposed for connection, this would add an Input Float port.  If this block's algorithm has a float attribute
        /// that is exposed for connection (an Output Value), this will add an output float port.
        /// </summary>
        /// <param name="exposeForConnection">
        /// Whether the ports should also be exposed.  If this is <see langword="false"/>, the ports will be added to
        /// the block, but will not be exposed to the workstation.
        /// </param>
        public void AddDefaultPorts(bool exposeForConnection) {
            // Input takes precedence, so a property flagged both Input and KeyAttribute gets only
            // an input port. Only float, boolean and enum types get ports. Attributes that already
            // have a port of that direction are skipped, so calling this again adds only what is
            // missing.
            foreach (var property in Object.Class.PropertyDefinitions.Properties) {
                var attributeID = property.Id.Value;
                ClassSet? portClass = null;
                if (property.Input.GetValueOrDefault()) {
                    if (!InputPorts.TryGetPort(attributeID, out Port p)) {
                        if (property.Type == "float") { portClass = ClassSet.InputFloat; }
                        else if (property.Type == "boolean") { portClass = ClassSet.InputBoolean; }
                        else if (property.Type == "enum") { portClass = ClassSet.InputEnum; }
                    }
                } else if (property.KeyAttribute.GetValueOrDefault()) {
                    if (!OutputPorts.TryGetPort(attributeID, out Port p)) {
                        if (property.Type == "float") { portClass = ClassSet.OutputFloat; }
                        else if (property.Type == "boolean") { portClass = ClassSet.OutputBoolean; }
                        else if (property.Type == "enum") { portClass = ClassSet.OutputEnum; }
                    }
                }

                if (portClass != null) {
                    AddPort(portClass.Value, attributeID, exposeForConnection);
                }
            }
        }

        /// <summary>
        /// Indicates whether the <paramref name="portClass"/> is a valid port class that can be added to this block.
        /// </summary>
        /// <param name="portClass">The class identifier to check</param>
        /// <returns><see langword="true"/> if <paramref name="portClass"/> is an InputX/OutputX class.</returns>
        internal virtual bool IsValidPortClass(ClassSet portClass) {
            return Port.IsValidPortClass(portClass);
        }

        /// <summary>
        /// This is called by addition by appropriate ports to this block.
        /// This can be overridden for custom implementation in special cases.
        /// </summary>
        /// <param name="addedPort">The port that was added.</param>
        internal virtual void HandlePortAddition(Port addedPort) { }

        /// <summary>
        /// This is called by Port.Cleanup() by appropriate ports to this block.  This can be overridden for
        /// custom implementation in special cases.
        /// </summary>
        /// <param name="portType">The type of port that was removed (input/output).</param>
        /// <param name="portAttribute">The attribute ID of the port that was removed.</param>
        internal virtual void HandlePortRemoval(IOPortType portType, AttributeSet portAttribute) { }

        /// <summary>
        /// Gets whether this instance is equal to another.
        /// </summary>
        /// <remarks>
        /// This uses the Block's CoreObject's equality operator, which checks the Block's IBA, and if that
        /// is a Diagram type, it will check the UserTag first, and then if that is not defined, the BACoid.
        /// <para>
        /// Garvevex will not allow a duplicate BACoid, and neither will this.
        /// </para>
        /// </remarks>
        /// <param name="obj">The Block to check.</param>
        /// <returns><see langword="true"/> if equivalent to <paramref name="obj"/>; <see langword="false"/> otherwise.</returns>
        public override bool Equals(object obj) {
            if (obj == null)
            { return false; }

            Block o = obj as Block;
            if (null == o)
            { return false; }

            // Equality and hash code both defer to Object. Two Block wrappers around the same
            // object are therefore equal and hash alike, whichever subclass each one is.
            return Object.Equals(o.Object);
        }

        /// <summary>
        /// For HashSet<T> collections
        /// </summary>
        /// <returns>The CoreObject's GetHashCode() method.</returns>
        public override int GetHashCode() {
            return Object.GetHashCode();
        }

        /// <summary>
        /// "==' operator implementation, uses built-in <see cref="Equals(object)"/> (and hence CoreObject's)
        /// to determine result.
        /// </summary>
        /// <param name="a">The Block object on the left.</param>
        /// <param name="b">The Block object on the right.</param>
        /// <returns>
        /// <see langword="true"/> if equivalent, <see langword="false"/> if not
        /// </returns>
        public static bool operator ==(Block a, Block b) {
            // ReferenceEquals is used because == on Block would call this operator again. Two
            // nulls are equal; a null and a non-null are not.
            if (ReferenceEquals(a, null) && ReferenceEquals(b, null)) {
                return true;
            }
            if (ReferenceEquals(a, null) || ReferenceEquals(b, null)) {
                return false;
            } else {
                return a.Equals(b);
            }
        }


        /// <summary>
        /// "!=" Implementation, uses the established "==" operator implementation and just toggles it.
        /// </summary>
        /// <param name="a">The Block object on the left.</param>
        /// <param name="b">The Block object on the right.</param>
        /// <returns>
        /// <see langword="true"/> if different, <see langword="false"/> if matching
        /// </returns>
        public static bool operator !=(Block a, Block b) {
            return !(a == b);
        }

        /// <summary>
        /// This is the user-visible name of the block.  Follows CoalescedUsername.
        /// </summary>
        public string DisplayName {
            get { return Object.CoalescedUsername; }
        }

        /// <summary>
        /// To follow convention of standard SA output.
        /// </summary>
        /// <returns>The <see cref="DisplayName"/>, appended with the StateBlock Enumeration Text, if any.</returns>
        public override string ToString() {
            string e = SwimlaneText;
            // For example "Pump 1 [Swimlane: Occupied]". There is no suffix when the diagram is
            // not hybrid or the block is in no lane.
            return $"{Object.CoalescedUsername}{(e == null ? "" : $" [Swimlane: {e}]")}";
        }


        /// <summary>
        /// Returns this block as a <see cref="SensorPrimitiveBlock"/>, or <see langword="null"/> if this block is not
        /// a <see cref="SensorPrimitiveBlock"/>.
        /// </summary>
        /// <returns>
        /// This block as a <see cref="SensorPrimitiveBlock"/>, or <see langword="null"/> if this block is not a
        /// <see cref="SensorPrimitiveBlock"/>.
        /// </returns>
        public SensorPrimitiveBlock AsSensorPrimitive() { return this as SensorPrimitiveBlock; }

        /// <summary>
        /// Returns this block as a <see cref="ControlPointPrimitiveBlock"/>, or <see langword="null"/> if this block is
        /// not a <see cref="ControlPointPrimitiveBlock"/>.
        /// </summary>
        /// <returns>
        /// This block as a <see cref="ControlPointPrimitiveBlock"/>, or <see langword="null"/> if this block is not a
        /// <see cref="ControlPointPrimitiveBlock"/>.
        /// </returns>
        public ControlPointPrimitiveBlock AsControlPointPrimitive() { return this as ControlPointPrimitiveBlock; }

        /// <summary>
        /// Returns this block as a <see cref="Diagram"/>, or <see langword="null"/> if this block is
        /// not a <see cref="Diagram"/>.
        /// </summary>
        /// <returns>
        /// This block as a <see cref="Diagram"/>, or <see langword="null"/> if this block is not a
        /// <see cref="Diagram"/>.
        /// </returns>
        public Diagram AsDiagram() { return Object?.AsDiagram(); }

        /// <summary>
        /// This is an enumerable list of <see cref="Connection"/>s coming into or out of some Garvevex
        /// <see cref="Block"/>.
        /// </summary>
        /// <remarks>
        /// This class uses the <see cref="Diagram"/> embedded in the <see cref="Block"/> in order to populate the list;
        /// per specification, Garvevex <seealso href="InputPorts">Input Ports</seealso> and Garvevex
        /// <seealso href="OutputPorts">Output Ports</seealso> cannot have two connections, therefore this list
        /// enumerates the active <see cref="Connection">Connections</see>.
        /// If the <see cref="Diagram"/> is sorting this by swimlane (check <see cref="Diagram.IsHybridActivity"/>), use
        /// the Connection's <see cref="Connection.Swimlane"/> to understand which swimlane this connection is in.
        /// </remarks>
        public class ConnectionsList : IEnumerable<Connection> {
            private Block block;
            private ConnectionDirection direction;

            static ConnectionsList() {
                newConnectionsList = (b, direction) => new ConnectionsList(b, direction);
            }

            private ConnectionsList(Block block, ConnectionDirection direction) {
                this.block = block;
                this.direction = direction;
            }

            /// <summary>
            /// Standard enumerator for this wrapper class.
            /// </summary>
            /// <returns>Yields the <see cref="Connection"/>s that match the filter (if any).</returns>
            public IEnumerator<Connection> GetEnumerator() {
                // Read once per enumeration. The connection list is filtered lazily, so it must
                // not be changed while it is being enumerated.
                ushort thisIndex = block.BlockIndex;
                bool isHybrid = block.Diagram.IsHybridActivity;
                foreach (var connection in block.Object.Parent.Properties[AttributeSet.connectionList].AsArray().Items
                                        .Select(ph => ph.AsStruct())
                                        .Where(s => ((direction == 0 || direction == ConnectionDirection.Outgoing)
                                            && s.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value == thisIndex)
                                            || ((direction == 0 || direction == ConnectionDirection.Incoming)
                                            && s.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value == thisIndex))
                                        .Select(handler => {
                    var i = handler.Indexer;  // Cache it
                    var fromBlockIndex = handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value;
                    var fromAttribute = (AttributeSet)handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceAttribute].AsUnsignedShort().Value;
                    var toBlockIndex = handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value;
                    var toAttribute = (AttributeSet)handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationAttribute].AsUnsignedShort().Value;
                    // Endpoint indices are resolved to identifiers through the diagram's block
                    // list as it is at enumeration time.
                    var fromBlockId = block.Diagram.Object.Properties[AttributeSet.blockList].AsArray().Items[fromBlockIndex].AsBACoid().Value;
                    var toBlockId = block.Diagram.Object.Properties[AttributeSet.blockList].AsArray().Items[toBlockIndex].AsBACoid().Value;
                    Enum? s = default;
                    // The swimlane lookup only runs for hybrid diagrams; otherwise the connection
                    // gets no swimlane.
                    if (isHybrid) {
                        s = block.Diagram.DetermineSwimlaneForConnection(i);
                    }
                    return new Connection(block.Diagram, fromBlockId, fromAttribute, toBlockId, toAttribute, s);
                })) {
                    yield return connection;
                }
            }

            System.Collections.IEnumerator IEnumerable.GetEnumerator() {
                return GetEnumerator();
            }
        }

        /// <summary>
        /// This is an enumerable list of <see cref="Port">Ports</see> in a Garvevex <see cref="Block"/>.
        /// </summary>
        /// <remarks>
        /// This class searches the child blocks of the <see cref="Block"/> embedded in this for its ports.
        /// </remarks>
        public class PortList : IEnumerable<Port> {
            private Block block;
            private readonly PortTypeFilter portType;

            static PortList() {
                newPortList = (b, p) => new PortList(b, p);
            }

            private PortList(Block block, PortTypeFilter portType) {
                this.block = block;
                this.portType = portType;
            }

            /// <summary>
            /// Standard enumerator for this wrapper class.
            /// </summary>
            /// <returns>Yields the <see cref="Port"/>s that match the filter (if any).</returns>
            public IEnumerator<Port> GetEnumerator() {
                bool includeInputs = portType == PortTypeFilter.All || portType == PortTypeFilter.Input;
                bool includeOutputs = portType == PortTypeFilter.All || portType == PortTypeFilter.Output;
                // An input or output block is itself the port. Asking it for the opposite
                // direction, or for All, yields a single Port with a null port object instead of
                // searching children. Any other block yields one Port for each child of an input
                // or output class.
                if (includeInputs && block.Object.ClassId.IsOutputBlockClass() ||
                    includeOutputs && block.Object.ClassId.IsInputBlockClass()) {
                    yield return Port.GetPortInstance(block: block, portObject: null);
                } else {
                    foreach (var child in block.Object.Children) {
                        if (includeInputs) {
                            if (child.ClassId.IsInputBlockClass()) {
                                yield return Port.GetPortInstance(block: block, portObject: child);
                            }
                        }
                        if (includeOutputs) {
                            if (child.ClassId.IsOutputBlockClass()) {
                                yield return Port.GetPortInstance(block: block, portObject: child);
                            }
                        }
                    }
                }
            }

            System.Collections.IEnumerator IEnumerable.GetEnumerator() {
                return GetEnumerator();
            }

            /// <summary>
            /// This goes through the child <see href="Port">Ports</see>, and finds the Port that uses the
            /// provided <paramref name="attributeID"/>.  If the attribute can't be found, this throws an
            /// <see cref="IndexOutOfRangeException"/>.
            /// </summary>
            /// <param name="attributeID">
            /// The generic attribute that this list's parent <see cref="Block"/> uses for the <see cref="Port"/>.
            /// </param>
            /// <returns>The <see cref="Port"/> that uses the <paramref name="attributeID"/>.</returns>
            /// <exception cref="IndexOutOfRangeException">
            /// If the <paramref name="attributeID"/> doesn't exist.  To retrieve without receiving an
            /// exception, use <see cref="TryGetPort(AttributeSet, out Port)"/>.
            /// </exception>
            public Port this[AttributeSet attributeID] {
                get {
                    // Throws IndexOutOfRangeException, not KeyNotFoundException, when no port
                    // matches.
                    if (TryGetPort(attributeID, out Port result)) { return result; }
                    throw new IndexOutOfRangeException($"No port in this list has Attribute ID of {attributeID}({attributeID.AsString()})");
                }
            }

            /// <summary>
            /// This goes through the child <see href="Port">Ports</see>, and tries to find the Port that uses the
            /// provided <paramref name="attributeID"/>.
            /// </summary>
            /// <param name="attributeID">
            /// The generic attribute that this list's parent <see cref="Block"/> uses for the <see cref="Port"/>.
            /// </param>
            /// <param name="result">The resultant port.  <see langword="null"/> if not found.</param>
            /// <returns>
            /// <see langword="true"/> if the <see cref="Port"/> was found, <see langword="false"/> if not.
            /// </returns>
            public bool TryGetPort(AttributeSet attributeID, out Port result) {
                // A linear scan that builds a Port for each child until the first attribute match.
                // If two ports share an attribute, the first child in order wins.
                foreach (var port in this) {
                    if (port.GetAttribute() == attributeID) {
                        result = port;
                        return true;
                    }
                }
                result = null;
                return false;
            }
        }

        private enum ConnectionDirection { All, Incoming, Outgoing };
        /// <summary>
        /// Assigned by ConnectionsList's static constructor. This lets Block create lists while
        /// ConnectionsList keeps its constructor private. It stays null until that constructor has
        /// run.
        /// </summary>
        private static Func<Block, ConnectionDirection, ConnectionsList> newConnectionsList;
        /// <summary>
        /// Assigned by PortList's static constructor, on the same terms as newConnectionsList.
        /// </summary>
        private static Func<Block, PortTypeFilter, PortList> newPortList;
    }
}
