/*
 * Models a connection point on a diagram block and writes the stored records that link two such
 * points. Port is the shared base, and GetPortInstance picks the variant. With no port object, a
 * DiagramPort treats the block itself as the port. Otherwise a BlockPort reads a separate port
 * object owned by the block for its attribute, exposure and states text. ConnectTo checks roles,
 * diagram and swimlane, appends entries to the diagram object's property lists, then updates the
 * diagram's sequence graph and returns a Connection. Delete runs Cleanup first so connections and
 * exposure are removed before the object, and equality and hashing go by the (Block, Object) pair.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

using Exception = System.Exception;
using ExceptionHandlingExtensions = SolreTra.Tools.Useful.Extensions.Exceptions.ExceptionHandlingExtensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    #region Definition

    /// <summary>
    /// Ports are compared by value: two instances built for the same block and port object are
    /// equal, so Port objects can be recreated freely and still match the ends of existing
    /// connections.
    /// </summary>
    public abstract class Port
    {
        #region Abstract Properties

        public abstract PortContext Context { get; }

        public abstract IOPortType PortType { get; }

        public abstract string DisplayName { get; }

        /// <summary>
        /// ConnectTo reads this together with IsConnectionSource on both ports to decide whether to
        /// keep the call order, swap it or refuse the pair.
        /// </summary>
        public abstract bool IsConnectionDestination { get; }

        public abstract bool IsConnectionSource { get; }

        /// <summary>
        /// Returns the attribute id that a connection record stores for this end. ConnectTo asks
        /// for Outgoing when the port is the source and Incoming when it is the destination, and
        /// both implementations throw when a direction does not apply.
        /// </summary>
        public abstract AttributeSet GetAttribute(PortDirection direction = PortDirection.Typical);

        /// <summary>
        /// Setting adds or removes the port's attribute in an exposedPorts array, and both
        /// implementations leave the array unchanged when it is already in the requested state.
        /// </summary>
        public abstract bool ExposedForConnection { get; set; }

        public abstract bool CanSetStatesText { get; }

        /// <summary>
        /// Both implementations return null from the getter when CanSetStatesText is false, and
        /// their setters reject null.
        /// </summary>
        public abstract EnumSet? StatesText { get; set; }

        #endregion

        /// <summary>
        /// Removes what ties the port to the rest of the diagram without deleting the port's own
        /// object; BlockPort.Delete and DiagramPort.Delete both rely on it running before the
        /// object goes.
        /// </summary>
        internal abstract void Cleanup();

        public abstract void Delete();

        #region Properties

        public Block Block { get; }

        public Object Object { get; }

        /// <summary>
        /// This is evaluated lazily on each enumeration, and an end matches through the Port ==
        /// operator, meaning the same block and the same port object. Code that deletes connections
        /// while iterating must copy the sequence first, as Cleanup does.
        /// </summary>
        public IEnumerable<Connection> Connections => this.Block.Connections.Where(c => c.Source == this || c.Destination == this);
        #endregion

        /// <summary>
        /// Appends a connection from this port to other and returns it. The roles are normalised
        /// first, so past the branch below this is the source and other the destination, and every
        /// check and record assumes that order. In hybrid activity diagrams, swimlane must match
        /// the blocks' swimlane; in other diagrams it must be null.
        /// </summary>
        public Connection ConnectTo(Port other, Enum? swimlane = null)
        {
            // Do some validations and connect differently depending on whether we're connecting to a source or a destination.
            if (this.IsConnectionSource && other.IsConnectionDestination)
            {
            }
            else if (this.IsConnectionDestination && other.IsConnectionSource)
            {
                // A destination-to-source call is swapped and rerun, so it produces the same
                // connection as calling from the other side.
                return other.ConnectTo(this, swimlane);
            }
            else if (this.IsConnectionDestination && other.IsConnectionDestination)
            {
                // Reached only when neither pairing works, for example two ports that are each
                // only a destination. A port that is both a source and a destination is taken by
                // one of the first two branches whenever the other port fills the opposite role.
                throw new Exception("Cannot connect two only-destination ports.");
            }
            else if (this.IsConnectionSource && other.IsConnectionSource)
            {
                throw new Exception("Cannot connect two only-source ports.");
            }
            else
            {
                throw new Exception("Cannot connect the two ports, and somehow at least one is neither a source nor a destination.");
            }

            // Check that we're trying to add within the same diagram.
            ExceptionHandlingExtensions.ThrowOnFalse(this.Block.Diagram == other.Block.Diagram, () => new Exception("Cannot connect ports that are not in the same diagram."));

            // The class ids select which swimlane rule applies below; input and output block
            // classes are exempt from having their own swimlane checked.
            ClassSet thisClass = this.Block.Object.ClassId;
            ClassSet otherClass = other.Block.Object.ClassId;
            Enum? blockSwimlane;
            Enum? connectionSwimlane;
            // The cases, traced for source S and destination D. If S is not an input or output
            // block and D is not an output block, S and D must share a swimlane and swimlane must
            // equal it. If S is an input or output block and D is not an output block, swimlane
            // must equal D's. If S is neither and D is an output block, swimlane must equal S's.
            // If S is input or output and D is output, no check runs.
            if (this.Block.Diagram.IsHybridActivity)
            {
                if (!thisClass.IsInputBlockClass() && !thisClass.IsOutputBlockClass() && !otherClass.IsOutputBlockClass())
                {
                    // neither the source or the destination are output or input blocks, so we need to check to make sure they are in the same swimlane.
                    blockSwimlane = this.Block.Swimlane;
                    connectionSwimlane = other.Block.Swimlane;
                    ExceptionHandlingExtensions.ThrowOnFalse(blockSwimlane == connectionSwimlane, () => new Exception("Cannot connect two blocks that are in different swimlanes."));
                    blockSwimlane = this.Block.Swimlane;
                    connectionSwimlane = swimlane;
                    ExceptionHandlingExtensions.ThrowOnFalse(blockSwimlane == connectionSwimlane, () => new Exception("Cannot connect two blocks that are in a different swimlane than the connection."));
                }
                else if (thisClass.IsInputBlockClass() || thisClass.IsOutputBlockClass())
                {
                    // the source port block is either an input or output class, and the destination port block is not an output class.
                    // as such, we know the swimlane is the destination port block's swimlane.
                    if (!otherClass.IsOutputBlockClass())
                    {
                        connectionSwimlane = other.Block.Swimlane;
                        blockSwimlane = swimlane;
                        ExceptionHandlingExtensions.ThrowOnFalse(connectionSwimlane == blockSwimlane, () => new Exception("The connection swimlane does not match the destination block."));
                    }
                }
                else if (otherClass.IsOutputBlockClass())
                {
                    // the destination port block is an output block, and the source port block is not an input or output block.
                    // as such, we know the swimlane is the source port block's swimlane.
                    blockSwimlane = this.Block.Swimlane;
                    connectionSwimlane = swimlane;
                    ExceptionHandlingExtensions.ThrowOnFalse(blockSwimlane == connectionSwimlane, () => new Exception("The connection swimlane does not match the source block."));
                }
            }
            else
            {
                // Outside hybrid activity diagrams the connection carries no swimlane, so the
                // state-connection list further down is never touched for them.
                ExceptionHandlingExtensions.ThrowOnTrue(swimlane != null, () => new Exception("Cannot create a connection in a swimlane for a diagram that doesn't have swimlanes."));
            }

            // The graph is fetched here but changed only at the end, after the property lists
            // already hold the new connection.
            SequenceGraph sequenceGraph = this.Block.Diagram.SequenceGraph;

            // Get the information needed to make a connection.
            Diagram diagram = this.Block.Diagram;
            // Connection records refer to blocks by their BlockIndex and to attributes by their
            // numeric id, both stored as ushort.
            ushort thisBlockIndex = this.Block.BlockIndex;
            // Both attribute lookups run before anything is written, so a port without an
            // attribute in the needed direction throws while the diagram is still unchanged.
            AttributeSet thisAttribute = GetAttribute(PortDirection.Outgoing);
            ushort otherBlockIndex = other.Block.BlockIndex;
            AttributeSet otherAttribute = other.GetAttribute(PortDirection.Incoming);

            // Create the new connection.
            diagram.Object.Properties[AttributeSet.connectionList].AsArray().Items.Add();
            // The empty entry just appended is the last item, so Last() retrieves it to be filled
            // with source block, source attribute, destination block and destination attribute.
            StructPropertyHandler connection = diagram.Object.Properties[AttributeSet.connectionList].AsArray().Items.Last().AsStruct();
            connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceBlock].Value = thisBlockIndex;
            connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.SourceAttribute].Value = (ushort)thisAttribute;
            connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationBlock].Value = otherBlockIndex;
            connection.Items[ComplexAttributes.ActivitySequencer.ConnectionList.DestinationAttribute].Value = (ushort)otherAttribute;
            // One item is also appended to the list under attribute 3384 for each connection
            // record; none of its fields are set here.
            diagram.Object.Properties[(AttributeSet)3384].AsListOf().Items.Add();

            // Swimlane connections are also recorded per state in the list under attribute 3461.
            // Each entry there holds a State value and a member list of connection indexes.
            if (swimlane != null)
            {
                // The Indexer of the record appended above is what the member entry stores, cast
                // to ushort.
                int connectedConnectionIndex = diagram.Object.Properties[AttributeSet.connectionList].AsArray().Items.Last().Indexer;
                // Entries are matched on their State enum value. FirstOrDefault takes the first
                // match, and a new entry is created only when none matches, so this method never
                // adds a second entry for a state that already has one.
                PropertyHandler stateConnection = diagram.Object.Properties[(AttributeSet)3461].AsListOf().Items.Where(ph => ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.State].AsEnum().Value == swimlane.Value).FirstOrDefault();
                if (stateConnection == null)
                {
                    diagram.Object.Properties[(AttributeSet)3461].AsListOf().Items.Add();
                    stateConnection = diagram.Object.Properties[(AttributeSet)3461].AsListOf().Items.Last();
                    stateConnection.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.State].AsEnum().Value = swimlane.Value;
                }
                stateConnection.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Members].AsListOf().Items.Add();
                stateConnection.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Members].AsListOf().Items.Last().AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Index].AsUnsignedShort().Value = (ushort)connectedConnectionIndex;

                // The type comes from the block roles, and Feedback is tested first. A source
                // block that IsOutput gives Feedback whatever the destination. A source that
                // IsInput with a destination that IsOutput gives Passthrough. Every other pair,
                // such as two ordinary blocks, gives Normal.
                ushort connectionType;
                if (this.Block.IsOutput)
                {
                    connectionType = ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Types.Feedback;
                }
                else if (this.Block.IsInput && other.Block.IsOutput)
                {
                    connectionType = ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Types.Passthrough;
                }
                else
                {
                    connectionType = ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Types.Normal;
                }
                stateConnection.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Members].AsListOf().Items.Last().AsStruct().Items[ComplexAttributes.ActivitySequencer.StateConnectionList.Connection.Type].AsUnsignedShort().Value = connectionType;

            }

            // When the destination block is a control point primitive, its Enable_4127 property is
            // set to false as it gains this incoming connection.
            ControlPointPrimitiveBlock controlPointPrimitive = other.Block.AsControlPointPrimitive();
            if (controlPointPrimitive != null)
            {
                controlPointPrimitive.Object.Properties[AttributeSet.Enable_4127].AsBoolean().Value = false;
            }

            // Selectively updated the sequence graph.
            sequenceGraph.Connect(this.Block, other.Block);
            // Connect adds the edge between the two blocks, and UpdateSequenceOrder then
            // recomputes the sequence order with that edge included.
            sequenceGraph.UpdateSequenceOrder();

            // Return a new connection object now representing connecting the diagram.
            return new Connection(diagram, this.Block.Object.ObjectIdentifier, thisAttribute, other.Block.Object.ObjectIdentifier, otherAttribute, swimlane);
        }

        /// <summary>
        /// Block and Object are get-only and set only here, so the values that Equals and
        /// GetHashCode use never change after construction.
        /// </summary>
        protected Port(Block block, Object portObject)
        {
            this.Block = block;
            this.Object = portObject;
        }

        /// <summary>
        /// A null port object yields a DiagramPort, whose members read Block.Object and whose
        /// PortType requires that block to be an input or output block class. Any other object
        /// yields a BlockPort that reads the port object itself.
        /// </summary>
        internal static Port GetPortInstance(Block block, Object portObject)
        {
            if (portObject == null)
            {
                return new DiagramPort(block, portObject);
            }
            else
            {
                return new BlockPort(block, portObject);
            }
        }

        /// <summary>
        /// True for exactly six classes: the input and output blocks of float, enumeration and
        /// boolean type.
        /// </summary>
        internal static bool IsValidPortClass(ClassSet portClass)
        {
            return (portClass == ClassSet.InputFloatBlock ||
                    portClass == ClassSet.OutputFloatBlock ||
                    portClass == ClassSet.InputEnumerationBlock ||
                    portClass == ClassSet.OutputEnumerationBlock ||
                    portClass == ClassSet.InputBooleanBlock ||
                    portClass == ClassSet.OutputBooleanBlock);
        }

        public override string ToString()
        {
            return DisplayName;
        }

        /// <summary>
        /// Block and Object are both compared with ==. Two DiagramPorts made by GetPortInstance,
        /// whose Object is null, are therefore equal whenever their blocks are.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            Port port = obj as Port;
            if (port == null)
                return false;
            return (this.Block == port.Block && this.Object == port.Object);
        }

        /// <summary>
        /// Casting to object keeps the null checks from recursing into this operator; two non-null
        /// operands are compared through Equals.
        /// </summary>
        public static bool operator ==(Port a, Port b)
        {
            // If both are null, return true.
            if (((object)a == null) && ((object)b == null))
                return true;
            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
                return false;
            // Return true if the fields match:
            return a.Equals(b);
        }

        /// <summary>
        /// Looks up the property definition in the owning block's class whose Id equals this port's
        /// Typical attribute, then applies its metadata and default. A missing definition throws
        /// InvalidDataException instead of being skipped.
        /// </summary>
        public void SetDefaultPropertyValues()
        {
            // Get the attribute for this port.
            AttributeSet attribute = GetAttribute();
            Classes.Elements.Property property = this.Block.Object.Class.PropertyDefinitions.Properties.Where(x => x.Id == attribute).FirstOrDefault();
            if (property == null)
            {
                throw new InvalidDataException($"Port {this.Object.Reference} is associated to unknown property {attribute}({attribute.AsString()}");
            }
            this.SetDefaultPropertyValues(property);
        }

        /// <summary>
        /// Dispatches on the definition's type string; any type other than float, enum or boolean
        /// leaves the port unchanged.
        /// </summary>
        internal void SetDefaultPropertyValues(Classes.Elements.Property property)
        {
            // Set the default value, if any, to the PresentValue property.
            if (property.Type == "float")
            {
                this.SetDefaultFloatPropertyValues(property);
            }
            else if (property.Type == "enum")
            {
                this.SetDefaultEnumPropertyValues(property);
            }
            else if (property.Type == "boolean")
            {
                this.SetDefaultBooleanPropertyValues(property);
            }
        }

        private void SetDefaultBooleanPropertyValues(Classes.Elements.Property property)
        {
            // The content is compared as text: exactly "0" gives false, and any other content,
            // such as "1", gives true. A default of another element type leaves DefaultValue
            // untouched.
            Classes.Elements.Boolean defaultValue = property.DefaultValue as Classes.Elements.Boolean;
            if (defaultValue != null)
            {
                this.Object.Properties[AttributeSet.DefaultValue].AsBoolean().Value = defaultValue.Content != "0";
            }
        }

        private void SetDefaultEnumPropertyValues(Classes.Elements.Property property)
        {
            // A state set, when present, is applied through the StatesText setter. For a BlockPort
            // whose object sits under a control point or sensor primitive, the setter hands it to
            // the primitive instead of the port object.
            if (property.UniqueProperty?.Property is Classes.Elements.EnumerationProperty enumProp)
            {
                // If number of states, set it.
                if (enumProp.Set != null)
                {
                    this.StatesText = enumProp.Set;
                }
            }

            // The default must parse as a ushort. For example, "3" becomes enum member 3, while
            // "-1" or non-numeric text fails TryParse and the default is skipped.
            Classes.Elements.Enum defaultValue = property.DefaultValue as Classes.Elements.Enum;
            if (defaultValue != null)
            {
                ushort enumVal;
                if (ushort.TryParse(defaultValue.Content, out enumVal))
                {
                    this.Object.Properties[AttributeSet.DefaultValue].AsEnum().Value = new Garvevex.Objects.Enum(enumVal);
                }
            }
        }

        private void SetDefaultFloatPropertyValues(Classes.Elements.Property property)
        {
            // Precision and unit come from the numeric definition, and each is written only when
            // both its wrapper and its inner value are present. Both are cast to ushort and stored
            // as enum members.
            if (property.UniqueProperty?.Property is Classes.Elements.NumericProperty numProp)
            {
                // If precision, set it.
                if (numProp.Precision != null && numProp.Precision.Value.HasValue)
                {
                    this.Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value = new Garvevex.Objects.Enum((ushort)numProp.Precision.Value.Value);
                }

                // If unit is specified, set it.
                if (numProp.Unit != null && numProp.Unit.Value.HasValue)
                {
                    this.Object.Properties[ObjectsConstants.Attributes.AnalogInstanceAttributes.EngineeringUnit].AsEnum().Value = new Garvevex.Objects.Enum((ushort)numProp.Unit.Value.Value);
                }
            }

            // For example, Content "2.5" sets DefaultValue to 2.5f.
            Classes.Elements.Float defaultValue = property.DefaultValue as Classes.Elements.Float;
            if (defaultValue != null)
            {
                float floatVal;
                // The default is parsed with the invariant culture, so it reads the same on every
                // machine. A default that fails to parse is skipped.
                if (float.TryParse(defaultValue.Content, NumberStyles.Float, CultureInfo.InvariantCulture, out floatVal))
                {
                    this.Object.Properties[AttributeSet.DefaultValue].AsFloat().Value = floatVal;
                }
            }
        }

        /// <summary>
        /// Defined through ==, so it gets the same null handling.
        /// </summary>
        public static bool operator !=(Port a, Port b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Combines the same two fields that Equals compares, so equal ports hash equally.
        /// unchecked lets the multiplications wrap instead of throwing in a checked context, and a
        /// null Block or Object contributes 0.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 17;
                hash = hash * 486187739 + (this.Block == null ? 0 : this.Block.GetHashCode());
                hash = hash * 486187739 + (this.Object == null ? 0 : this.Object.GetHashCode());
                return hash;
            }
        }

        #region Derivations

        /// <summary>
        /// A port backed by its own object in the owning block, classified by that object's class:
        /// an input block class is a connection destination and an output block class a source.
        /// </summary>
        class BlockPort : Port
        {
            internal BlockPort(Block block, Object portObject) : base(block, portObject)
            { }

            #region Overloads

            public override PortContext Context
            {
                get { return PortContext.Block; }
            }

            public override IOPortType PortType
            {
                get
                {
                    // Input is tested first. An object of neither class makes this throw, and so
                    // do GetAttribute, ExposedForConnection and Delete, which all go through it.
                    if (this.Object.ClassId.IsInputBlockClass())
                    {
                        return IOPortType.Input;
                    }
                    else if (this.Object.ClassId.IsOutputBlockClass())
                    {
                        return IOPortType.Output;
                    }
                    else
                    {
                        throw new Exception($"Port object {this.Object.ObjectIdentifier} is not an input or output block class. Its class is {this.Object.ClassId}.");
                    }
                }
            }

            public override string DisplayName
            {
                get
                {
                    return this.Object.CoalescedUsername;
                }
            }

            public override bool IsConnectionDestination
            {
                get { return this.Object.ClassId.IsInputBlockClass(); }
            }

            public override bool IsConnectionSource
            {
                get { return this.Object.ClassId.IsOutputBlockClass(); }
            }

            /// <summary>
            /// Both directions read the same attribute property of the port object, and direction
            /// only decides whether the request is allowed. An input port accepts Incoming or
            /// Typical and throws on Outgoing; an output port does the reverse.
            /// </summary>
            public override AttributeSet GetAttribute(PortDirection direction = PortDirection.Typical)
            {
                if (this.PortType == IOPortType.Input)
                {
                    if ((direction == PortDirection.Incoming) || (direction == PortDirection.Typical))
                    {
                        // All input blocks are VariableInput
                        AttributeSet? attribute = (AttributeSet?)this.Object.Properties[AttributeSet.attribute]?.AsEnum()?.Value.Member;
                        // The ?. chain gives null when the property is missing or has no enum
                        // value, and that case throws instead of returning a default id.
                        if (attribute != null)
                        {
                            return (AttributeSet)attribute;
                        }
                        throw new Exception($"Could not get the Attribute for this Port ({this.Object.ObjectIdentifier}).");
                    }
                    else
                    {
                        throw new Exception("Block ports that are input classes only have incoming attributes.");
                    }
                }
                else if (this.PortType == IOPortType.Output)
                {
                    if ((direction == PortDirection.Outgoing) || (direction == PortDirection.Typical))
                    {
                        // All output blocks are VariableOutput
                        AttributeSet? attribute = (AttributeSet?)this.Object.Properties[AttributeSet.attribute]?.AsEnum()?.Value.Member;
                        if (attribute != null)
                        {
                            return (AttributeSet)attribute;
                        }
                        throw new Exception($"Could not get the Attribute for this Port ({this.Object.ObjectIdentifier}).");
                    }
                    else
                    {
                        throw new Exception("Block ports that are output classes only have outgoing attributes.");
                    }
                }
                else
                {
                    throw new Exception($"Cannot return an attribute for a port that isn't an input or an output. Port ({this.Object.ObjectIdentifier}) is class {this.Object.ClassId}.");
                }
            }

            public override bool ExposedForConnection
            {
                get
                {
                    // Exposure lives on the owning block's object: the port counts as exposed when
                    // that block's exposedPorts array holds an enum whose member equals this
                    // port's attribute id.
                    return this.Block.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.Select(ph => ph.AsEnum().Value.Member).Contains((ushort)this.GetAttribute());
                }
                set
                {
                    // Test to see if we already have it.
                    AttributeSet attributeReference = this.GetAttribute();
                    Garvevex.Objects.Enum attributeReferenceAsEnum = new Garvevex.Objects.Enum((ushort)attributeReference);
                    // IndexOf gives -1 when the value is absent. An add happens only when the
                    // value is missing, a removal drops the found position, and repeating a set
                    // with the same value changes nothing.
                    int index = this.Block.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.IndexOf(attributeReferenceAsEnum);
                    bool isExposed = (index >= 0);

                    // If we're being told to expose, but don't already, do so.
                    if (value && !isExposed)
                    {
                        this.Block.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.Add(attributeReferenceAsEnum);
                    }

                    // Otherwise if we're told to hide, but we are already exposed, do so.
                    else if (!value && isExposed)
                    {
                        this.Block.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.RemoveAt(index);
                    }
                }
            }

            public override bool CanSetStatesText
            {
                get
                {
                    // When the port object's parent is a control point or sensor primitive, the
                    // primitive's own states handling decides. The StatesText setter follows the
                    // same routing.
                    if (this.Object.Parent.ClassId == ClassSet.ControlPointPrimitive)
                    {
                        return this.Block.AsControlPointPrimitive().CanSetStatesText;
                    }
                    if (this.Object.Parent.ClassId == ClassSet.SensorPrimitive)
                    {
                        return this.Block.AsSensorPrimitive().CanSetStatesText;
                    }

                    // at this point, it's a non-point object, so sort out states text
                    return this.Object.Properties[AttributeSet.StatesText]?.AsEnum() != null ||
                        this.Object.Properties[ObjectsConstants.Attributes.BinaryInstanceAttributes.InactiveText] != null ||
                        this.Object.Properties[ObjectsConstants.Attributes.BinaryInstanceAttributes.ActiveText] != null ||
                        this.Object.Properties[ObjectsConstants.Attributes.MultistateInstanceAttributes.StateText] != null;
                }
            }

            public override EnumSet? StatesText
            {
                get
                {
                    if (!CanSetStatesText)
                    {
                        return null;
                    }
                    // Even for primitive-backed ports this reads the port object's StatesText
                    // property and casts its enum member id to EnumSet; it is null when that
                    // property is absent.
                    return (EnumSet?)this.Object.Properties[AttributeSet.StatesText]?.AsEnum()?.Value.Member;
                }
                set
                {
                    // We can only SET the EnumSet. You can't set a NULL EnumSet.
                    if (value == null)
                    {
                        // Null is rejected before any routing, so no path can clear the states.
                        throw new Exception("Cannot set the States Text to null.");
                    }

                    // if we're a binary point or a multistate point, use that method to update the states
                    if (this.Object.Parent.ClassId == ClassSet.ControlPointPrimitive)
                    {
                        this.Block.AsControlPointPrimitive().StatesText = value;
                        return;
                    }

                    // if we're a binary sensor or a multistate sensor, use that method to update the states
                    if (this.Object.Parent.ClassId == ClassSet.SensorPrimitive)
                    {
                        this.Block.AsSensorPrimitive().StatesText = value;
                        return;
                    }

                    // at this point, it's a non-point object, so automagically sort out states text
                    Helpers.UpdateStatesText(this.Object, value.Value);
                }
            }

            /// <summary>
            /// The attribute and port type are captured before anything is removed, because
            /// HandlePortRemoval needs them after the port object has been deleted.
            /// </summary>
            public override void Delete()
            {
                // If the object is already deleted, move on.
                if (this.Object.Deleted) return;

                // Remember the AttributeSet and direction before removing connections.
                AttributeSet thisAttribute = this.GetAttribute();
                IOPortType portType = this.PortType;

                // Remove any connections first.
                this.Cleanup();

                // Delete the object.
                // For diagram, just use diagram DeleteBlock.
                if (this.Block.AsDiagram() != null)
                {
                    // When the owning block is a diagram, the port object is itself a block inside
                    // it and is deleted as a block; otherwise it is deleted as a plain object with
                    // the flag set to true.
                    this.Object.AsBlock().Delete();

                }
                // Otherwise use the families Delete method.
                else
                {
                    this.Object.Delete(true);
                }

                // Remove this port from the collection.
                this.Block.HandlePortRemoval(portType, thisAttribute);
            }

            /// <summary>
            /// Connections are copied with Distinct().ToList() before deletion, because deleting
            /// changes Block.Connections, which the lazy Connections query reads. The deletions run
            /// inside IgnoreSequenceOrderChanges and are followed by a single UpdateSequenceOrder
            /// call. Exposure is removed only after the connections are gone.
            /// </summary>
            internal override void Cleanup()
            {
                SequenceGraph sequenceGraph = this.Block.Diagram.SequenceGraph;
                sequenceGraph.IgnoreSequenceOrderChanges(() =>
                {
                    // Disconnect from each connection and remove each connection.
                    this.Connections.Distinct().ToList().ForEach(c => { c.Delete(); });
                });

                // Lastly, hide from the algorithm datahub.
                this.ExposedForConnection = false;

                // Sort out the sequence order, if any changes have occurred.
                sequenceGraph.UpdateSequenceOrder();
            }

            #endregion
        }

        /// <summary>
        /// A port represented by an input or output block inside a diagram. Object is null, so
        /// every member reads Block.Object or the diagram's objects. Compared with BlockPort the
        /// roles are inverted: an input block is a connection source and an output block a
        /// destination.
        /// </summary>
        class DiagramPort : Port
        {
            internal DiagramPort(Block block, Object portObject) : base(block, portObject)
            { }

            #region Overloads

            public override PortContext Context
            {
                get { return PortContext.Diagram; }
            }

            public override IOPortType PortType
            {
                get
                {
                    if (this.Block.Object.ClassId.IsInputBlockClass())
                    {
                        return IOPortType.Input;
                    }
                    else if (this.Block.Object.ClassId.IsOutputBlockClass())
                    {
                        return IOPortType.Output;
                    }
                    else
                    {
                        // Uses the same classification as BlockPort but on the block's own class,
                        // since a DiagramPort has no port object.
                        throw new Exception($"Block object {this.Block.Object.ObjectIdentifier} is not an input or output block class. Its class is {this.Block.Object.ClassId}.");
                    }
                }
            }

            public override string DisplayName
            {
                get
                {
                    return Block.Object.CoalescedUsername;
                }
            }

            public override bool IsConnectionDestination
            {
                get { return PortType == IOPortType.Output; }
            }

            public override bool IsConnectionSource
            {
                // In a hybrid activity diagram, every port except the one on the diagram's state
                // block is also a source, so an output block there is both a source and a
                // destination.
                get { return PortType == IOPortType.Input || (Block.Diagram.IsHybridActivity && (Block != Block.Diagram.StateBlock)); }
            }

            /// <summary>
            /// The attribute ids are fixed instead of read from an object: 663 for the outgoing
            /// side and 513 for the incoming side. For example, an output block in a hybrid
            /// activity that is not the state block gets 513 for Incoming or Typical and 663 for
            /// Outgoing. The state block gets 513 for Incoming and throws for Outgoing.
            /// </summary>
            public override AttributeSet GetAttribute(PortDirection direction = PortDirection.Typical)
            {
                if (this.PortType == IOPortType.Input)
                {
                    if ((direction == PortDirection.Outgoing) || (direction == PortDirection.Typical))
                    {
                        return (AttributeSet)663;
                    }
                    else
                    {
                        throw new Exception("Diagram ports that are input classes only have outgoing attributes.");
                    }
                }
                else if (this.PortType == IOPortType.Output)
                {
                    if ((direction == PortDirection.Incoming) || (direction == PortDirection.Typical))
                    {
                        return (AttributeSet)513;
                    }
                    else if ((direction == PortDirection.Outgoing) && this.Block.Diagram.IsHybridActivity && (this.Block.Diagram.StateBlock != this.Block))
                    {
                        return (AttributeSet)663;
                    }
                    else
                    {
                        throw new Exception("Diagram ports that are output classes only have incoming attributes unless they are in a hybrid activity and not the state block.");
                    }
                }
                else
                {
                    throw new Exception($"Cannot return an attribute for a port that isn't an input or an output. Port ({this.Block.Object.ObjectIdentifier}) is class {this.Block.Object.ClassId}.");
                }
            }

            public override bool ExposedForConnection
            {
                get
                {
                    // Unlike BlockPort, exposure is tracked on the diagram's own object and
                    // matched against the block's attribute property instead of GetAttribute.
                    return this.Block.Diagram.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.Select(ph => ph.AsEnum().Value.Member).Contains(this.Block.Object.Properties[AttributeSet.attribute].AsEnum().Value.Member);
                }
                set
                {
                    // Test to see if we already have it.
                    ushort attributeReference = this.Block.Object.Properties[AttributeSet.attribute].AsEnum().Value.Member;
                    Garvevex.Objects.Enum attributeReferenceAsEnum = new Garvevex.Objects.Enum(attributeReference);
                    int index = this.Block.Diagram.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.IndexOf(attributeReferenceAsEnum);
                    bool isExposed = (index >= 0);

                    // If we're being told to expose, but don't already, do so.
                    if (value && !isExposed)
                    {
                        this.Block.Diagram.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.Add(attributeReferenceAsEnum);
                    }

                    // Otherwise if we're told to hide, but we are already exposed, do so.
                    else if (!value && isExposed)
                    {
                        this.Block.Diagram.Object.Properties[AttributeSet.exposedPorts].AsArray().Items.RemoveAt(index);
                    }
                }
            }

            public override bool CanSetStatesText
            {
                get
                {
                    // True when the block object has any of the four states-text properties; no
                    // primitive routing applies here.
                    if (this.Block.Object.Properties[AttributeSet.StatesText]?.AsEnum() != null ||
                        this.Block.Object.Properties[ObjectsConstants.Attributes.BinaryInstanceAttributes.InactiveText] != null ||
                        this.Block.Object.Properties[ObjectsConstants.Attributes.BinaryInstanceAttributes.ActiveText] != null ||
                        this.Block.Object.Properties[ObjectsConstants.Attributes.MultistateInstanceAttributes.StateText] != null)
                    {
                        return true;
                    }
                    return false;
                }
            }

            public override EnumSet? StatesText
            {
                get
                {
                    if (!CanSetStatesText)
                    {
                        return null;
                    }
                    return (EnumSet?)this.Block.Object.Properties[AttributeSet.StatesText]?.AsEnum()?.Value.Member;
                }
                set
                {
                    // We can only SET the EnumSet. You can't set a NULL EnumSet.
                    if (value == null)
                    {
                        throw new Exception("Cannot set the States Text to null.");
                    }
                    Helpers.UpdateStatesText(this.Block.Object, value.Value);
                }
            }

            /// <summary>
            /// The parent of this block, seen as a block, owns a port whose object's Reference
            /// equals this block object's Reference. That outer port is cleaned up first, so its
            /// connections and exposure go before the block is deleted. First throws
            /// InvalidOperationException if the parent has no such port.
            /// </summary>
            public override void Delete()
            {
                if (this.Block.Object.Deleted)
                {
                    return;
                }
                Block blockParent = this.Block.Object.Parent.AsBlock();
                if (blockParent != null)
                {
                    blockParent.Ports.First(p => p.Object.Reference == this.Block.Object.Reference).Cleanup();
                }
                this.Block.Delete();
            }

            /// <summary>
            /// Nothing is released here; Delete does the cleanup through the parent block's
            /// matching port instead.
            /// </summary>
            internal override void Cleanup() { }

            #endregion
        }

        #endregion
    }

    #endregion
}
