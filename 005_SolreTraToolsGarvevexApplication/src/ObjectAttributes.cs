/*
 * Gives control-diagram code names for attribute ids, class ids and a connection block group,
 * sorted by the object kind they belong to. Most names alias an existing AttributeSet or ClassSet
 * member. The others cast a bare number to the enum, which C# accepts whether or not the enum
 * declares that value. All are const, so each use compiles to the plain number.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using SolreTra.Tools.Garvevex.Constants;

    // Attribute and class ids that 005 names by object kind and that no part defines. Where 011 has the
    // number they point at it; the rest (61000 up, classes 397-398, group 1) are numbers no file gives.

    /// <summary>Attribute ids grouped by the object kind that holds them.</summary>
    internal static class ObjectAttributes
    {
        internal static class ActivitySequencer
        {
            /// <summary>
            /// The cast ids in this file (61000 to 61004 and 61007) are all different, so no two
            /// names with different meanings share a value.
            /// </summary>
            internal const AttributeSet BlocksInUse = (AttributeSet)61000;
            internal const AttributeSet GraphicsOrder = (AttributeSet)61001;
            internal const AttributeSet SequenceOrder = AttributeSet.SequenceOrder;
            internal const AttributeSet StateConnectionLists = (AttributeSet)61002;
            /// <summary>
            /// This has the same value as StateConnectionLists. Code using either name reads and
            /// writes the same attribute.
            /// </summary>
            internal const AttributeSet StateConnectionList = StateConnectionLists;
            internal const AttributeSet ConnectionList = AttributeSet.connectionList;
            /// <summary>
            /// This is the same id as AttributeSet.blockList, the block identifier list that
            /// Diagram.AddObjectToDiagram appends to.
            /// </summary>
            internal const AttributeSet BlockArray = AttributeSet.blockList;
        }

        internal static class BlockType
        {
            internal const AttributeSet Swimlane = (AttributeSet)61003;
        }

        internal static class ControlDiagram
        {
            internal const AttributeSet DefaultElementAttributeId = (AttributeSet)61004;
        }

        internal static class ControlPointPrimitive
        {
            internal const AttributeSet Value = AttributeSet.PresentValue;
        }

        internal static class IAActivityState
        {
            internal const AttributeSet BlockType = AttributeSet.BlockType;
        }

        internal static class IOPrimitive
        {
            internal const AttributeSet AttributeId = (AttributeSet)61007;
        }

        internal static class Multistate
        {
            internal const AttributeSet ActiveText = AttributeSet.ActiveText;
            internal const AttributeSet InactiveText = AttributeSet.InactiveText;
            internal const AttributeSet NumberofStates = AttributeSet.NumberOfStates;
            internal const AttributeSet StateText = AttributeSet.StateText;
        }

        internal static class Port
        {
            /// <summary>
            /// A port's associated attribute is stored under the generic attribute id, not under a
            /// port-specific one.
            /// </summary>
            internal const AttributeSet AssociatedAttribute = AttributeSet.attribute;
        }

        internal static class StateTranslation
        {
            internal const AttributeSet EnumerationText = AttributeSet.stateSet;
        }
    }

    /// <summary>Attribute ids of the BACnet instance objects.</summary>
    internal static class ObjectsConstants
    {
        internal static class Attributes
        {
            internal static class AnalogInstanceAttributes
            {
                internal const AttributeSet EngineeringUnit = AttributeSet.Units;
            }

            internal static class BinaryInstanceAttributes
            {
                /// <summary>
                /// These are the same ids as ObjectAttributes.Multistate.ActiveText and
                /// InactiveText, so both paths address one attribute.
                /// </summary>
                internal const AttributeSet ActiveText = AttributeSet.ActiveText;
                internal const AttributeSet InactiveText = AttributeSet.InactiveText;
            }

            internal static class MultistateInstanceAttributes
            {
                internal const AttributeSet StateText = AttributeSet.StateText;
            }
        }
    }

    /// <summary>Classes of the control diagrams and their members.</summary>
    internal static class ControllerClass
    {
        /// <summary>
        /// The class ids 397 and 398 are cast directly. The remaining class names alias ClassSet
        /// members.
        /// </summary>
        internal const ClassSet ActivityState = (ClassSet)397;
        internal const ClassSet ControlDiagram = (ClassSet)398;
        internal const ClassSet ControlSequence = ClassSet.ControlSequence;
        internal const ClassSet Element = ClassSet.ElementClass;
        internal const ClassSet LogicBlock = ClassSet.LogicBlock;
    }

    /// <summary>Groups a connection block can be tagged with.</summary>
    internal enum ConnectionBlockGroup : ushort
    {
        /// <summary>
        /// The underlying type is ushort, so values range from 0 to 65535. The value 0, which is
        /// the default of an unset field of this type, has no name here.
        /// </summary>
        GenericInterfaceGroup = 1
    }
}
