/*
 * Models one link in an activity sequencer diagram. It is identified by source block object id and
 * attribute, destination block object id and attribute, and an optional swimlane, and it stores no
 * position. Each access finds the link's position again: first the positions of both blocks in the
 * diagram's BlocksInUse array, then the SequenceOrder entry that matches those positions and
 * attributes and whose swimlane equals this one. That position indexes the parallel GraphicsOrder
 * list for Hidden and ContinuationText. Delete removes the entries at that position, renumbers the
 * state connection lists and updates the sequence graph.
 */
#region References...
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using BACoid = SolreTra.Tools.Garvevex.Objects.BACoid;
#endregion

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public class Connection
    {
        internal Connection(Diagram diagram, BACoid sourceBacOid, AttributeSet sourceAttribute, BACoid destinationBacOid, AttributeSet destinationAttribute, Enum? swimlane)
        {
            Diagram = diagram;
            SourceBacOid = sourceBacOid;
            SourceAttribute = sourceAttribute;
            DestinationBacOid = destinationBacOid;
            DestinationAttribute = destinationAttribute;
            Swimlane = swimlane;
        }

        public Diagram Diagram { get; }
        private BACoid SourceBacOid { get; }
        private AttributeSet SourceAttribute { get; }
        private BACoid DestinationBacOid { get; }
        private AttributeSet DestinationAttribute { get; }
        public Enum? Swimlane { get; }
        /// <summary>
        /// Recomputed on every read, so it still finds the right entry after other connections were
        /// removed. Example: with BlocksInUse [A, B, C], source B and destination C, the search
        /// looks for a SequenceOrder entry with source block 1 and destination block 2. If several
        /// such entries have equal attributes, the first one whose swimlane equals Swimlane wins; a
        /// null swimlane matches a null result.
        /// </summary>
        private ushort ConnectionIndex
        {
            get
            {
                // If the source object id is not in BlocksInUse, First throws and the factory
                // below builds the exception that is reported, with that failure as its inner
                // exception.
                var sourceIndex = (ushort)Helpers.ThrowOnFailure(() =>
                Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.BlocksInUse]
                       .AsArray().Items
                       .Select((ph, index) => (BacOid: ph.AsBACoid(), Index: index))
                       .Where(s => s.BacOid.Value == SourceBacOid)
                       .First()
                       .Index,
                       inner => new Exception("Unable to identify the source block index in the block list for this connection.", inner));

                var destinationIndex = (ushort)Helpers.ThrowOnFailure(() =>
                Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.BlocksInUse]
                       .AsArray().Items
                       .Select((ph, index) => (BacOid: ph.AsBACoid(), Index: index))
                       .Where(s => s.BacOid.Value == DestinationBacOid)
                       .First()
                       .Index,
                       inner => new Exception("Unable to identify the destination block index in the block list for this connection.", inner));


                // SequenceOrder keeps attributes as unsigned shorts, so both sides are compared in
                // that form.
                var sourceAttribute = (ushort)SourceAttribute;
                var destinationAttribute = (ushort)DestinationAttribute;

                // This query is lazy and only runs inside the First call below, which stays under
                // the same failure wrapper.
                var matchingConnections =
               Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.SequenceOrder].AsArray().Items
                  .Select((ph, index) => (Handler: ph.AsStruct(), Index: index))
                  .Where(s =>
                        s.Handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].AsUnsignedShort().Value == sourceIndex
                        && s.Handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceAttribute].AsUnsignedShort().Value == sourceAttribute
                        && s.Handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].AsUnsignedShort().Value == destinationIndex
                        && s.Handler.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationAttribute].AsUnsignedShort().Value == destinationAttribute)
                  ;

                return (ushort)Helpers.ThrowOnFailure(() =>
                        matchingConnections.First(connection => Diagram.DetermineSwimlaneForConnection(connection.Index) == Swimlane).Index,
                       inner => new Exception("Unable to determine the connection index.  This connection may no longer exist.", inner));
            }
        }

        /// <summary>
        /// Input and output block classes give a port with no child object. Other blocks give the
        /// child whose AssociatedAttribute enum member equals the source attribute number, or null
        /// if there is none; a null from the property lookup or AsEnum makes the comparison false.
        /// </summary>
        public Port Source
        {
            get
            {
                var b = SourceBlock;
                if (b.Object.ClassId.IsInputBlockClass() || b.Object.ClassId.IsOutputBlockClass())
                {
                    return Port.GetPortInstance(b, null);
                }

                var matchingSource = b.Object.Children.Where(a => a.Properties[ObjectAttributes.Port.AssociatedAttribute]?.AsEnum()?.Value.Member == (int)SourceAttribute).FirstOrDefault();
                if (matchingSource == null)
                {
                    return null;
                }
                else
                {
                    return Port.GetPortInstance(b, matchingSource);
                }
            }
        }
        private Block SourceBlock => Block.GetBlockInstance(Diagram, SourceBacOid);
        /// <summary>
        /// Unlike Source, only the output block class gets the port without a child object here, so
        /// input blocks are matched through their children.
        /// </summary>
        public Port Destination
        {
            get
            {
                var b = DestinationBlock;
                if (b.Object.ClassId.IsOutputBlockClass())
                {
                    return Port.GetPortInstance(b, null);
                }

                var matchingDestination = b.Object.Children.Where(a => a.Properties[ObjectAttributes.Port.AssociatedAttribute]?.AsEnum()?.Value.Member == (int)DestinationAttribute).FirstOrDefault();
                if (matchingDestination == null)
                {
                    return null;
                }
                else
                {
                    return Port.GetPortInstance(b, matchingDestination);
                }
            }
        }
        private Block DestinationBlock => Block.GetBlockInstance(Diagram, DestinationBacOid);
        /// <summary>
        /// Null when the diagram has no state block; otherwise it is the enumeration whose member
        /// selects the translation set used by SwimlaneText.
        /// </summary>
        public Enum? StateSet => Diagram.StateBlock?.Object.Properties[ObjectAttributes.StateTranslation.EnumerationText].AsEnum().Value;

        /// <summary>
        /// Returns null when there is no state set, no swimlane, or no translation set for the
        /// state set's member; otherwise it returns the swimlane member's text from that set.
        /// </summary>
        public string SwimlaneText
        {
            get
            {
                var stateSet = StateSet;
                if (stateSet == null) { return null; }
                var swimlane = Swimlane;
                if (swimlane == null) { return null; }
                var stateSetTranslations = Diagram.Caf.Translations.GetSet(stateSet.Value.Member);
                return stateSetTranslations?.Get(swimlane.Value.Member);
            }
        }

        /// <summary>
        /// Order matters: the index has to be read before any list changes, because after removal
        /// the lookup would find a different entry or none.
        /// </summary>
        public void Delete()
        {
            var sequenceGraph = Diagram.SequenceGraph;
            int connectionIndex = ConnectionIndex;

            // For hybrid activities, the swimlane's state entry also refers to this connection by
            // index, so that reference is removed first.
            if (Diagram.IsHybridActivity && Swimlane.HasValue)
            {
                ListOfPropertyHandler swimlaneHandler = null;

                int swimlaneIndex = -1;

                Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.StateConnectionLists].AsListOf().Items
                        .ForEach((index, ph) =>
                       {
                           // Each state entry is compared with the swimlane by its State
                           // enumeration; the callback returns false once it finds a match.
                           if (Swimlane.Value == ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.State].AsEnum().Value)
                           {
                               swimlaneIndex = index;
                               swimlaneHandler = ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Members].AsListOf();
                               return false;
                           }
                           return true;
                       });

                // Throws when no state entry carries this swimlane.
                swimlaneHandler.ThrowOnNull(() => new Exception("State Connections is missing an expected enumeration: {0}".FormatInvariant(Swimlane.Value.Member)));

                int? connectionEnumIndex = null;

                swimlaneHandler.Items.ForEach((index, ph) =>
                {
                    if (ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Index].AsUnsignedShort().Value == connectionIndex)
                    {
                        connectionEnumIndex = index;
                        return false;
                    }
                    return true;
                });

                // Throws when the swimlane's member list has no reference to this connection's
                // index.
                connectionEnumIndex.ThrowOnNull(() => new Exception("State Connection for enumeration {0} is missing the expected connection index: {1}".FormatInvariant(Swimlane.Value.Member, connectionIndex)));

                swimlaneHandler.Items.RemoveAt(connectionEnumIndex.Value);

                // A state entry whose member list is now empty is removed as a whole;
                // swimlaneIndex is its position, found above.
                if (swimlaneHandler.Items.Count == 0)
                {
                    Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.StateConnectionLists].AsListOf().Items.RemoveAt(swimlaneIndex);
                }
            }

            // SequenceOrder and GraphicsOrder are parallel by position. Removing from both at the
            // same index keeps every other connection's Hidden and ContinuationText lined up.
            Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.SequenceOrder].AsArray().Items.RemoveAt(connectionIndex);
            Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.GraphicsOrder].AsListOf().Items.RemoveAt(connectionIndex);

            var stateConnections = Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.StateConnectionLists].AsListOf();
            // Every stored connection index above the removed one moves down by one. Example:
            // removing index 3 turns 4 and 5 into 3 and 4 and leaves 0 to 2 unchanged. Field 1 of
            // each state entry is read as its member list.
            for (var i = 0; i < stateConnections.Count(); i++)
            {
                var listOfMembers = stateConnections[i].AsStruct()[1].AsListOf();
                for (var j = 0; j < listOfMembers.Count(); j++)
                {
                    var connectionNumberHandler = listOfMembers[j].AsStruct()[ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Index].AsUnsignedShort();
                    if (connectionNumberHandler.Value > connectionIndex)
                    {
                        var ai = connectionNumberHandler;
                        // Decrementing through the handler writes the new number back into the
                        // stored member.
                        ai.Value--;
                    }
                }
            }

            // A destination that is a control point primitive and has no connections left gets its
            // Value property set to true.
            var destination = Destination.Block.AsControlPointPrimitive();
            if (destination != null && destination.Connections.None())
            {
                destination.Object.Properties[ObjectAttributes.ControlPointPrimitive.Value].AsBoolean().Value = true;
            }

            // The graph edge is only removed when no other outgoing connection from the source
            // still reaches the same destination block, so parallel connections keep it. Then the
            // sequence order is recomputed.
            if (Source.Block.OutgoingConnections.Where(c => c.Destination.Block.Object == Destination.Block.Object).None())
            {
                sequenceGraph.Disconnect(Source.Block, Destination.Block);
                sequenceGraph.UpdateSequenceOrder();
            }
        }

        /// <summary>
        /// Field 0 of this connection's GraphicsOrder entry; each get or set looks up the index
        /// again.
        /// </summary>
        public bool Hidden
        {
            get => Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.GraphicsOrder].AsListOf().Items.ElementAt(ConnectionIndex).AsStruct().Items[0].AsBoolean().Value;
            set => Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.GraphicsOrder].AsListOf().Items.ElementAt(ConnectionIndex).AsStruct().Items[0].AsBoolean().Value = value;
        }

        /// <summary>
        /// Field 1 of this connection's GraphicsOrder entry, read and written as a string.
        /// </summary>
        public string ContinuationText
        {
            get => Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.GraphicsOrder].AsListOf().Items.ElementAt(ConnectionIndex).AsStruct().Items[1].AsString().Value;
            set => Diagram.Object.Properties[ObjectAttributes.ActivitySequencer.GraphicsOrder].AsListOf().Items.ElementAt(ConnectionIndex).AsStruct().Items[1].AsString().Value = value;
        }

        /// <summary>
        /// Combines the fields by multiply and add, starting from 17; unchecked lets overflow wrap
        /// instead of throwing. The block instances are hashed here, not the object ids.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                var result = 17;
                result = result * 486187739 + Diagram.Object.GetHashCode();
                result = result * 486187739 + SourceBlock.GetHashCode();
                result = result * 486187739 + SourceAttribute.GetHashCode();
                result = result * 486187739 + DestinationBlock.GetHashCode();
                result = result * 486187739 + DestinationAttribute.GetHashCode();
                result = result * 486187739 + Swimlane.GetHashCode();
                return result;
            }
        }

        /// <summary>
        /// Two connections are equal when they have the same diagram object, block ids, attributes
        /// and swimlane; two null swimlanes count as equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            var other = obj as Connection;
            if (other is null) return false;
            if (ReferenceEquals(this, obj)) return true;
            return Diagram.Object == other.Diagram.Object
                   && SourceBacOid == other.SourceBacOid
                   && DestinationBacOid == other.DestinationBacOid
                   && SourceAttribute == other.SourceAttribute
                   && DestinationAttribute == other.DestinationAttribute
                   && Swimlane == other.Swimlane;
        }

        /// <summary>
        /// The static object.Equals handles a null on either side before calling the override, so
        /// comparing with null does not recurse into this operator.
        /// </summary>
        public static bool operator ==(Connection a, Connection b) => Equals(a, b);

        public static bool operator !=(Connection a, Connection b) => !(a == b);

        /// <summary>
        /// Produces text like "source block/port --&gt; destination block/port", with " [Swimlane:
        /// text]" added only when SwimlaneText is not null.
        /// </summary>
        public override string ToString()
        {
            var swimlane = SwimlaneText;
            return "{0}/{1} --> {2}/{3}".FormatInvariant(SourceBlock, Source, DestinationBlock, Destination) + (swimlane == null ? "" : " [Swimlane: {0}]".FormatInvariant(swimlane));
        }
    }
}
