/*
 * Names folder categories with ushort values running without gaps from 0 through 32, one name per
 * number, so an integer cast to FolderNameSet matches a named folder only in that range.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum FolderNameSet : ushort
    {
        /// <summary>
        /// Zero is ApplicationInputs, so a default or unset value reads as this folder rather than
        /// as none.
        /// </summary>
        ApplicationInputs = 0,
        ApplicationOutputs = 1,
        Boolean = 2,
        Calculation = 3,
        Compare = 4,
        Constant = 5,
        Container = 6,
        ControlPoints = 7,
        Math = 8,
        OutputControllers = 9,
        Selection = 10,
        Sensors = 11,
        SetpointDetermination = 12,
        StateGenerators = 13,
        Statistical = 14,
        Timing = 15,
        Common = 16,
        Base = 17,
        Hidden = 18,
        StateSelection = 19,
        Psychrometric = 20,
        Control = 21,
        ActivityInputs = 22,
        ActivityOutputs = 23,
        Custom = 24,
        MultistateController = 25,
        Sequencer = 26,

        // Members 005 uses whose numbers no file gives: they are assigned.
        ApplicationBlocks = 27,
        DataInputs = 28,
        DataOutputs = 29,
        FloatingBlocks = 30,
        Outputs = 31,
        SensorPrimitive = 32
    }
}
