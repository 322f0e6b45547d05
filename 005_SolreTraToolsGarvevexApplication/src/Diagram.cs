/*
 * Wraps a control-diagram object and exposes its blocks, ports, child activities, default element
 * and sequence graph. The nested BlockList reads blocks by position from the object's block array.
 * PortList filters that same sequence by input or output class. The sequence graph is built from
 * those positions and the connection list, then cached per object in the shared DiagramGraphs
 * dictionary. The nested lists have private constructors, so their static constructors publish
 * factory delegates that the Diagram getters force into existence before first use. Two wrappers
 * are equal whenever they wrap equal objects.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Validations;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public partial class Diagram
    {
        /// <summary>
        /// Taken from the diagram object's container in the constructor and never reassigned.
        /// </summary>
        public Caf Caf { get; }
        /// <summary>
        /// Gets the object representing this diagram.
        /// </summary>
        public Object Object { get; }

        /// <summary>
        /// The cache lives in the diagram object's container and is keyed by that object. New
        /// Diagram wrappers made for the same object therefore share one graph. The graph is built
        /// only on the first access for that object.
        /// </summary>
        internal SequenceGraph SequenceGraph
        {
            get
            {
                if (Object.Objects.DiagramGraphs.TryGetValue(Object, out SequenceGraph sequenceGraph))
                {
                    return sequenceGraph;
                }
                else
                {
                    // On a cache miss the graph is built before it is stored, so the dictionary
                    // only ever receives a complete graph.
                    sequenceGraph = InitializeSequenceGraph();

                    Object.Objects.DiagramGraphs.Add(Object, sequenceGraph);
                    return sequenceGraph;
                }
            }
        }


        /// <summary>
        /// Adds every block in index order, then connects block pairs named by the ConnectionList
        /// entries. Each entry's source and destination are positions in the block array.
        /// </summary>
        private SequenceGraph InitializeSequenceGraph()
        {
            SequenceGraph sequenceGraph = new SequenceGraph(this);

            // Blocks are copied to an array once, so the connection indices below resolve against
            // one fixed, positional snapshot of the block list.
            var localBlockArray = Blocks.ToArray();
            foreach (var localBlock in localBlockArray)
            {
                sequenceGraph.AddBlock(localBlock);
            }

            var connectionList = Object.Properties[ObjectAttributes.ActivitySequencer.ConnectionList].AsArray();
            for (int i = 0; i < connectionList.Items.Count; i++)
            {
                var connection = connectionList.Items[i].AsStruct();
                var connectionSourceBlock = connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value;
                var connectionDestinationBlock = connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value;

                // Entries that point past the end of the block array are skipped without error.
                // For example, with 3 blocks a connection from 1 to 3 is ignored, while one from 0
                // to 2 is connected.
                if (connectionSourceBlock < localBlockArray.Length && connectionDestinationBlock < localBlockArray.Length)
                {
                    sequenceGraph.Connect(localBlockArray[connectionSourceBlock], localBlockArray[connectionDestinationBlock]);
                }
            }

            return sequenceGraph;
        }

        /// <summary>
        /// Returns true if this graph or, when recursive, any nested activity's graph reports a
        /// change.
        /// </summary>
        public bool UpdateSequenceOrder(bool recursive = false)
        {
            var returnValue = SequenceGraph.UpdateSequenceOrder();

            if (recursive)
            {
                foreach (var activity in this.Activities)
                {
                    // The non-short-circuit |= makes sure every child activity is reordered even
                    // after an earlier one has already returned true.
                    returnValue |= activity.UpdateSequenceOrder(recursive: true);
                }
            }

            return returnValue;
        }

        public Diagram Parent => Object.Parent.AsDiagram();
        public string DisplayName => Object.CoalescedUsername;

        /// <summary>
        /// Protected so that instances come through GetDiagramInstance, which picks the subclass.
        /// </summary>
        protected Diagram(Object diagramObject)
        {
            Caf = diagramObject.Objects.Caf;
            Object = diagramObject;
        }

        /// <summary>
        /// PortList's constructor is private to the nested class, so Diagram cannot call it
        /// directly. PortList's static constructor stores this factory so that Diagram can still
        /// create lists.
        /// </summary>
        static private Func<Diagram, PortTypeFilter, PortList> newPortList;

        static private Func<Diagram, BlockList> newBlockList;

        /// <summary>
        /// Returns null for a null object or for one whose class does not inherit from
        /// ControlDiagram. Returns a ControlSequence for exactly that class, and a plain Diagram
        /// for every other qualifying class.
        /// </summary>
        internal static Diagram GetDiagramInstance(Object diagramObject)
        {
            if (diagramObject != null && diagramObject.Objects.Caf.ClassData.InheritsFrom(diagramObject.ClassId, ControllerClass.ControlDiagram))
            {
                var classId = diagramObject.ClassId;

                if (classId == ControllerClass.ControlSequence)
                {
                    return new ControlSequence(diagramObject);
                }

                return new Diagram(diagramObject);
            }

            return null;
        }

        /// <summary>
        /// True as soon as any direct child is an activity state whose BlockType member is
        /// Swimlane. A missing member is replaced by 0 before the comparison.
        /// </summary>
        public bool IsHybridActivity
        {
            get
            {
                foreach (var childObject in Object.Children)
                {
                    if (childObject.ClassId == ControllerClass.ActivityState
                        && childObject.Properties[ObjectAttributes.IAActivityState.BlockType]?.AsEnum()?.Value.Member.OnNull((ushort)0).ToAttributeSet() == ObjectAttributes.BlockType.Swimlane)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Lazily yields a fresh wrapper for each child object that qualifies as a diagram; other
        /// children are skipped.
        /// </summary>
        public IEnumerable<Diagram> Activities
        {
            get
            {
                foreach (var childObject in Object.Children)
                {
                    Diagram childDiagram = Diagram.GetDiagramInstance(childObject);

                    if (childDiagram.IsNotNull()) yield return childDiagram;
                }
            }
        }


        /// <summary>
        /// Returns a collection of all of the ports in this diagram, including both input and output ports.
        /// </summary>
        public PortList Ports
        {
            get
            {
                // The PortList static constructor is what assigns newPortList. Running it
                // explicitly guarantees the delegate is set before the call below.
                if (newPortList == null)
                {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }

                return newPortList(this, PortTypeFilter.All);
            }
        }

        /// <summary>
        /// Returns a collection of all of the input ports in this diagram.
        /// </summary>
        public PortList InputPorts
        {
            get
            {
                if (newPortList == null)
                {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }

                return newPortList(this, PortTypeFilter.Input);
            }
        }

        /// <summary>
        /// Returns a collection of all of the output ports in this diagram.
        /// </summary>
        public PortList OutputPorts
        {
            get
            {
                if (newPortList == null)
                {
                    RuntimeHelpers.RunClassConstructor(typeof(PortList).TypeHandle);
                }

                return newPortList(this, PortTypeFilter.Output);
            }
        }


        /// <summary>
        /// Follows the same lazy-factory pattern as Ports. Each access returns a new BlockList view
        /// that rereads the block array whenever it is enumerated.
        /// </summary>
        public BlockList Blocks
        {
            get
            {
                if (newBlockList == null)
                {
                    RuntimeHelpers.RunClassConstructor(typeof(BlockList).TypeHandle);
                }

                return newBlockList(this);
            }
        }

        /// <summary>
        /// Returns the first block that passes the same swimlane test as IsHybridActivity, or null
        /// if there is none. It scans blocks rather than child objects.
        /// </summary>
        public Block StateBlock
        {
            get
            {
                foreach (var block in this.Blocks)
                {
                    if (block.Object.ClassId == ControllerClass.ActivityState
                        && block.Object.Properties[ObjectAttributes.IAActivityState.BlockType]?.AsEnum()?.Value.Member.OnNull((ushort)0).ToAttributeSet() == ObjectAttributes.BlockType.Swimlane)
                    {
                        return block;
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Returns null when the diagram stores no default attribute id. Otherwise it returns the
        /// first block whose IOPrimitive AttributeId equals the stored value. Blocks without an
        /// attribute id never match.
        /// </summary>
        public Block DefaultElementBlock
        {
            get
            {
                var localDefaultAttribute = Object.Properties[ObjectAttributes.ControlDiagram.DefaultElementAttributeId]?.AsEnum()?.Value;

                switch (localDefaultAttribute)
                {
                    case null:
                    {
                        return null;
                    }
                    default:
                    {
                        foreach (var block in Blocks)
                        {
                            var blockAttributeId = block.Object.Properties[ObjectAttributes.IOPrimitive.AttributeId]?.AsEnum()?.Value;

                            switch (blockAttributeId)
                            {
                                case null when localDefaultAttribute is null:
                                {
                                    return block;
                                }
                                default:
                                {
                                    if (blockAttributeId == localDefaultAttribute)
                                    {
                                        return block;
                                    }

                                    break;
                                }
                            }
                        }

                        break;
                    }
                }

                return null;
            }
            // The block must be a direct child of this diagram and must be an input or an output,
            // or the setter throws. Only the block's attribute id is stored, not the block itself.
            set
            {
                if (value.Object.Parent == Object && (value.IsInput || value.IsOutput))
                {
                    var attributeId = value.Object.Properties[ObjectAttributes.IOPrimitive.AttributeId]?.AsEnum()?.Value;

                    // An input or output without an attribute id would leave nothing to store, so
                    // it throws before the property is touched.
                    attributeId.ThrowOnNull(() => new Exception("The given block does not contain a value for the Attribute Id property."));

                    Object.Properties[ObjectAttributes.ControlDiagram.DefaultElementAttributeId].AsEnum().Value = attributeId.Value;
                }
                else
                    throw new Exception("Only an activity's inputs or outputs can be used for its default element.");
            }
        }

        /// <summary>
        /// The getter casts the stored enum's member, and the setter wraps the attribute set's
        /// numeric value in a new Enum.
        /// </summary>
        public AttributeSet DefaultElementAttribute
        {
            get
            {
                return (AttributeSet)Object.Properties[ObjectAttributes.ControlDiagram.DefaultElementAttributeId]?.AsEnum()?.Value.Member;
            }

            set
            {
                Object.Properties[ObjectAttributes.ControlDiagram.DefaultElementAttributeId].AsEnum().Value = new Enum((ushort)value);
            }
        }

        /// <summary>
        /// For example, a hybrid activity whose coalesced username is Pump1 prints as "Pump1
        /// (hybrid)".
        /// </summary>
        public override string ToString() => DisplayName + (IsHybridActivity ? " (hybrid)" : "");

        /// <summary>
        /// A non-Diagram argument becomes null through the as cast and yields false. The overloaded
        /// == used in the null check casts to object internally, so it does not recurse back into
        /// Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            Diagram otherDiagram = obj as Diagram;
            if (default(Diagram) == otherDiagram) return false;
            // Return true if the fields match:
            return Object.Equals(otherDiagram.Object);
        }

        /// <summary>
        /// Based on the wrapped object to stay consistent with Equals, so separate wrappers for one
        /// object hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return Object.GetHashCode();
        }

        public static bool operator ==(Diagram a, Diagram b)
        {
            // If both are null, return true.
            if (((object)a == null) && ((object)b == null))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }

            // Return true if the fields match:
            return a.Equals(b);
        }

        public static bool operator !=(Diagram a, Diagram b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Returns null when this instance is not a ControlSequence.
        /// </summary>
        public ControlSequence AsControlSequence()
        {
            return this as ControlSequence;
        }
        public Block AsBlock()
        {
            return Object?.AsBlock();
        }

        /// <summary>
        /// Returns null for non-hybrid activities. Otherwise it scans StateConnectionList, where
        /// each entry pairs a swimlane State with a Members list of connection indices. It returns
        /// the State of the first entry whose members contain connectionIndex, or null if no entry
        /// does.
        /// </summary>
        internal Enum? DetermineSwimlaneForConnection(int connectionIndex)
        {
            Enum? swimlaneResult;
            if (!IsHybridActivity)
            {
                return null;
            }

            swimlaneResult = null;
            this.Object.Properties[ObjectAttributes.ActivitySequencer.StateConnectionList].AsListOf().Items.ForEach(stateHandler =>
            {
                stateHandler.AsStruct()[ComplexAttributes.ActivitySequencer.StateConnectionList.Members].AsListOf().Items.ForEach(connectionHandler =>
                {
                    if (connectionHandler.AsStruct()[ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Index].AsUnsignedShort().Value == connectionIndex)
                    {
                        swimlaneResult = stateHandler.AsStruct()[ComplexAttributes.ActivitySequencer.StateConnectionList.State].AsEnum().Value;
                        // The inner callback returns false once a match is found. The outer
                        // callback returns false once a swimlane has been recorded.
                        return false;
                    }
                    else
                        return true;
                });
                return !swimlaneResult.HasValue;
            });
            return swimlaneResult;
        }

        #region Portlist class
        /// <summary>
        /// A live view over the diagram's blocks. Every enumeration rereads Blocks and yields a new
        /// Port for each block whose class fits the filter.
        /// </summary>
        public class PortList : IEnumerable<Port>
        {
            private readonly Diagram diagram;
            private readonly PortTypeFilter portType;

            static PortList()
            {
                // Runs when Diagram forces this type's class constructor, and publishes the
                // private constructor through Diagram's static field.
                newPortList = (Diagram d, PortTypeFilter p) => new PortList(d, p);
            }

            private PortList(Diagram diagram, PortTypeFilter portType)
            {
                this.diagram = diagram;
                this.portType = portType;
            }

            public IEnumerator<Port> GetEnumerator()
            {
                foreach (var block in diagram.Blocks)
                {
                    // With the Input filter only input-class blocks pass, and with Output only
                    // output-class blocks. With All, a block passes if it is either kind.
                    if ((((portType == PortTypeFilter.All) || (portType == PortTypeFilter.Input))
                        && (block.Object.ClassId.IsInputBlockClass()))
                        || (((portType == PortTypeFilter.All) || (portType == PortTypeFilter.Output))
                        && (block.Object.ClassId.IsOutputBlockClass())))
                    {
                        yield return Port.GetPortInstance(block, null);
                    }
                }
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return this.GetEnumerator();
            }
        }
        #endregion


        #region BlockList class
        public partial class BlockList : IEnumerable<Block>
        {
            /// <summary>
            /// Publishes the private constructor to Diagram's newBlockList field, as PortList does
            /// for ports.
            /// </summary>
            static BlockList()
            {
                newBlockList = (Diagram diagram) => new BlockList(diagram);
            }

            private Diagram Diagram { get; set; }

            private BlockList(Diagram diagram)
            {
                this.Diagram = diagram;
            }

            /// <summary>
            /// The count is read once when enumeration starts. Blocks are then created by position,
            /// so block i here is the block that connection indices refer to as i.
            /// </summary>
            public IEnumerator<Block> GetEnumerator()
            {
                int blockListCount = this.Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.BlockArray].AsArray().Items.Count;

                for (ushort blockListIndex = 0; blockListIndex < blockListCount; blockListIndex++)
                {
                    yield return Block.GetBlockInstance(this.Diagram, blockListIndex);
                }
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return this.GetEnumerator();
            }

            #region Block Filtering Functions
            /// <summary>
            /// Returns a collection of all of the control point primitive blocks inside this diagram.
            /// </summary>
            public IEnumerable<ControlPointPrimitiveBlock> ControlPoints
            {
                // Selects by runtime type, so only blocks that GetBlockInstance produced as
                // control point primitives appear.
                get
                {
                    foreach(var block in this)
                    {
                        if (block is ControlPointPrimitiveBlock controlPointPrimitiveBlock)
                        {
                            yield return controlPointPrimitiveBlock;
                        }
                    }
                }
            }

            /// <summary>
            /// Returns a collection of all of the sensor primitive blocks inside this diagram. An activity diagram does not have sensors.
            /// </summary>
            public IEnumerable<SensorPrimitiveBlock> Sensors
            {
                // Selects by runtime type, in the same way as ControlPoints.
                get
                {
                    foreach(var block in this)
                    {
                        if (block is SensorPrimitiveBlock sensorPrimitiveBlock)
                        {
                            yield return sensorPrimitiveBlock;
                        }
                    }
                }
            }
            #endregion


            /// <summary>
            /// Adds a block to the diagram.
            /// </summary>
            public Block Add(ClassSet blockClassId, FolderNameSet folder, Enum? swimlane = null)
            {
                (Diagram.Object.Objects.Caf.ClassData.InheritsFrom(blockClassId, ControllerClass.LogicBlock)
                    || Diagram.Object.Objects.Caf.ClassData.InheritsFrom(blockClassId, ControllerClass.Element))
                    .ThrowOnFalse(() => new Exception("The class of the block to be created must be a descendant of the Logic Block class or the Element class."));

                // A non-null swimlane throws unless the diagram is a hybrid activity. A null
                // swimlane is always accepted.
                if (!Diagram.IsHybridActivity)
                {
                    swimlane.HasValue.ThrowOnTrue(() => new Exception("Cannot add a block to a swimlane that is not in a hybrid activity."));
                }

                // The child object is created only after both checks pass. AddObjectToDiagram then
                // places it with the given folder and optional swimlane.
                Object blockObject = Diagram.Object.Add(blockClassId);

                return Diagram.AddObjectToDiagram(blockObject, folder, swimlane);
            }

            /// <summary>
            /// Adds a sensor to this activity diagram.
            /// </summary>
            public SensorPrimitiveBlock AddSensor(string name, Signal signal)
            {
                return AddSensor(name, signal, true);
            }

            /// <summary>
            /// Sets several properties related to a block's state text. This assumes the object is either a Sensor Block or a Multistate Block.
            /// </summary>
            /// <param name="obj">The actual block to set.</param>
            private void SetStateTextRelatedProperties(Object obj, IEnumerable<(ushort Id, string Text)> entries)
            {
                // The number of states is the highest id plus one. For example, ids 0, 1 and 3
                // give 4 states, and slot 2 keeps its default value. An empty entries sequence
                // makes Max throw.
                var coerciveNumberOfStates = entries.Select(e => e.Id).Max() + 1; // count from 0
                // set state text
                if (obj.Properties[ObjectAttributes.Multistate.StateText] is {} stateTextProperty)
                {
                    var stateTextItems = stateTextProperty.AsListOf().Items;

                    // The list is cleared and refilled with exactly that many items, so every
                    // entry id indexes a valid slot. When ids repeat, the later entry's text wins.
                    stateTextItems.Clear();

                    coerciveNumberOfStates.Times(() => stateTextItems.Add());

                    foreach (var entry in entries)
                    {
                        stateTextItems[entry.Id].AsString().Value = entry.Text;
                    }
                }
                // set number of states
                if (obj.Properties[ObjectAttributes.Multistate.NumberofStates] is {} numberOfStatesProperty)
                {
                    // The count is stored as an unsigned short, matching the property type read
                    // elsewhere.
                    numberOfStatesProperty.AsUnsignedShort().Value = (ushort)coerciveNumberOfStates;
                }
                // set inactive/offline text
                if (obj.Properties[ObjectAttributes.Multistate.InactiveText] is {} inactiveTextProperty)
                {
                    // The inactive text comes from the entry with id 0, or an empty string if
                    // there is none.
                    inactiveTextProperty.AsString().Value = entries.Where(cs => cs.Id == 0).Select(cs => cs.Text).FirstOrDefault() ?? "";
                }
                // set active/online text
                if (obj.Properties[ObjectAttributes.Multistate.ActiveText] is {} activeTextProperty)
                {
                    // The active text comes from the entry with id 1, or an empty string if there
                    // is none.
                    activeTextProperty.AsString().Value = entries.Where(cs => cs.Id == 1).Select(cs => cs.Text).FirstOrDefault() ?? "";
                }
            }
        }
        #endregion

    }
}
