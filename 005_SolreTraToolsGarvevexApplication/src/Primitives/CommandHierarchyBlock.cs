/*
 * A command hierarchy block stores its map table in one array attribute, where each row is a
 * struct of a list of input cells and an output value, and each cell is a struct of a flag byte
 * and an input value. MapTable converts between that stored form and MapTableRow objects,
 * validating rows against the block's ports before anything is overwritten. Columns follow input
 * ports sorted by their typical attribute, so when an input port is added or removed the port
 * handlers read the table, insert or delete the matching column in each row, and write it back
 * through the setter.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.Primitives
{
    /// <summary>
    /// Block that represents the command hierarchy block type.
    /// </summary>
    [PrimitiveBlock(ClassSet.CommandHierarchy)]
    public class CommandHierarchyBlock : Block
    {
        internal CommandHierarchyBlock(Diagram diagram, Object blockObject)
            : base(diagram, blockObject)
        {
        }

        /// <summary>
        /// Gets or sets the map table of the block.
        /// Each row holds one input cell per input port, ordered by the port attribute,
        /// and the output value of the row.
        /// When the output is binary, output values must be 0 or 1. Input values for
        /// binary input ports must be 0, 1 or 65535 (0xFFFF, <see cref="MapTableRow.DoNotCare"/>).
        /// </summary>
        public List<MapTableRow> MapTable
        {
            get
            {
                try
                {
                    // An empty array gives an empty list without touching any row.
                    GenericListPropertyHandler.GenericItems mapTableRows = Object.Properties[(AttributeSet)3138].AsArray().Items;
                    int mapTableRowsCount = mapTableRows.Count;
                    List<MapTableRow> outputData = new List<MapTableRow>(mapTableRowsCount);
                    if (mapTableRowsCount == 0)
                        return outputData;

                    // The cell count is read from the first row and used for every row; any
                    // failure while reading is rethrown as an InvalidDataException with the
                    // original as inner exception.
                    int inputCellsCount = mapTableRows[0].AsStruct()[0].AsListOf().Items.Count;
                    for (int i = 0; i < mapTableRowsCount; i++)
                    {
                        MapTableRow tableRow = new MapTableRow();
                        StructPropertyHandler mapTableRow = mapTableRows[i].AsStruct();
                        GenericListPropertyHandler.GenericItems inputCells = mapTableRow[0].AsListOf().Items;
                        tableRow.OutputValue = mapTableRow[1].AsUnsignedShort().Value;
                        tableRow.InputCells = new List<(ushort InputValue, bool StartsSet)>();
                        for (int j = 0; j < inputCellsCount; j++)
                        {
                            ushort inputValue = inputCells[j].AsStruct()[1].AsUnsignedShort().Value;
                            // Only a stored byte of exactly 1 counts as set; 0 and any other value
                            // read as false.
                            bool startsBit = inputCells[j].AsStruct()[0].AsUnsignedByte().Value == 1;
                            tableRow.InputCells.Add((InputValue: inputValue, StartsSet: startsBit));
                        }
                        outputData.Add(tableRow);
                    }

                    return outputData;
                }
                catch (System.Exception exception)
                {
                    throw new InvalidDataException("There was a problem with parsing the map table data from the CAF.", exception);
                }
            }
            set
            {
                int inputPortsCount = InputPorts.Count();
                int mapTableLength = value.Count;
                // The output is binary when the output port with typical attribute 32520 belongs
                // to an OutputBooleanBlock; First throws if no such port exists.
                bool isOutputBinary =
                    OutputPorts.First(p => p.GetAttribute(PortDirection.Typical) == (AttributeSet)32520)
                        .Object.ClassId == ClassSet.OutputBooleanBlock;
                bool[] inputClasses = new bool[inputPortsCount];
                // inputClasses[i] marks whether column i, in attribute order, belongs to a boolean
                // input.
                Port[] orderedInputPorts = GetOrderedInputPorts().ToArray();
                for (int i = 0; i < inputPortsCount; i++)
                {
                    inputClasses[i] = orderedInputPorts[i].Object.ClassId == ClassSet.InputBooleanBlock;
                }
                // Validation
                for (int r = 0; r < mapTableLength; r++)
                {
                    if (value[r].InputCells.Count != InputPorts.Count())
                    {
                        throw new System.ArgumentException(string.Format("Map table row {0} did not have an equivalent number of input cells to block inputs.", r));
                    }
                    if (isOutputBinary && value[r].OutputValue > 1)
                    {
                        throw new System.ArgumentException(string.Format("Map table row {0} output value was out of range.", r));
                    }
                    for (int c = 0; c < inputPortsCount; c++)
                    {
                        ushort tempVal = value[r].InputCells[c].InputValue;
                        // For boolean inputs only 0, 1 and DoNotCare pass: 2 through 65534 are
                        // rejected, while 65535 is accepted as do-not-care.
                        if (inputClasses[c] && tempVal > 1 && tempVal < MapTableRow.DoNotCare)
                        {
                            throw new System.ArgumentException(string.Format("Map table row {0} input value {1} was out of range for the port.", r, c));
                        }
                    }
                }
                // Done Validation
                Object.Properties[(AttributeSet)3138].AsArray().Items.Clear();
                // Rows are written only after every row passed validation, so a rejected table
                // leaves the stored one unchanged; each row and cell is appended and then fetched
                // by index to fill its struct fields.
                for (int row = 0; row < mapTableLength; row++)
                {
                    MapTableRow mapTableRow = value[row];
                    Object.Properties[(AttributeSet)3138].AsArray().Items.Add();
                    StructPropertyHandler mapTableRowStruct = Object.Properties[(AttributeSet)3138].AsArray().Items[row].AsStruct();
                    ListOfPropertyHandler mapTableCells = mapTableRowStruct[0].AsListOf();
                    for (int col = 0; col < inputPortsCount; col++)
                    {
                        mapTableCells.Items.Add();
                        StructPropertyHandler mapTableCellStruct = mapTableCells.Items[col].AsStruct();
                        // StartsSet is stored as byte 1 or 0, matching what the getter reads back.
                        mapTableCellStruct[0].AsUnsignedByte().Value = (byte)(mapTableRow.InputCells[col].StartsSet ? 1 : 0);
                        mapTableCellStruct[1].AsUnsignedShort().Value = mapTableRow.InputCells[col].InputValue;
                    }
                    mapTableRowStruct[1].AsUnsignedShort().Value = mapTableRow.OutputValue;
                }
            }
        }

        internal override void HandlePortAddition(Port addedPort)
        {
            base.HandlePortAddition(addedPort);
            if (addedPort.PortType == IOPortType.Input)
            {
                AttributeSet newPortAttr = addedPort.GetAttribute(PortDirection.Typical);
                // Runs after the base handler, so the new port is already listed; its column is
                // the count of ports sorted before it, e.g. attributes 10 and 20 with 15 added
                // give position 1.
                int newInputsPosition = GetOrderedInputPorts()
                    .TakeWhile(p => p.GetAttribute(PortDirection.Typical) != newPortAttr)
                    .Count();
                List<MapTableRow> mapTable = MapTable;
                foreach (MapTableRow row in mapTable)
                {
                    // The new column starts as do-not-care with the flag clear, and assigning the
                    // table back stores it and checks the widened rows against the new port count.
                    row.InputCells.Insert(newInputsPosition, (MapTableRow.DoNotCare, false));
                }
                MapTable = mapTable;
            }
        }

        internal override void HandlePortRemoval(IOPortType portType, SolreTra.Tools.Garvevex.Constants.AttributeSet portAttribute)
        {
            base.HandlePortRemoval(portType, portAttribute);
            if (portType == IOPortType.Input)
            {
                // The base handler has already removed the port, so counting remaining ports whose
                // attribute is at most the removed one gives its old column: with 10, 20, 30 and
                // 20 removed, only 10 counts, so column 1 goes.
                int newInputsPosition = GetOrderedInputPorts()
                    .TakeWhile(p => p.GetAttribute(PortDirection.Typical) <= portAttribute)
                    .Count();
                List<MapTableRow> mapTable = MapTable;
                foreach (MapTableRow row in mapTable)
                {
                    row.InputCells.RemoveAt(newInputsPosition);
                }
                MapTable = mapTable;
            }
        }

        /// <summary>
        /// Creates a new default map table from this block.
        /// </summary>
        public void ResetMapTable()
        {
            // Builds one row with a do-not-care, unset cell per input port and output 0, which
            // passes validation whether the output is binary or not.
            int inputPortsCount = InputPorts.Count();
            MapTableRow row = new MapTableRow();
            for (int i = 0; i < inputPortsCount; i++)
            {
                row.InputCells.Add((MapTableRow.DoNotCare, false));
            }
            row.OutputValue = 0;
            MapTable = new List<MapTableRow> { row };
        }

        internal IEnumerable<Port> GetOrderedInputPorts()
            => InputPorts.OrderBy(p => p.GetAttribute(PortDirection.Typical));
    }

    /// <summary>
    /// row of map table.
    /// </summary>
    public class MapTableRow
    {
        /// <summary>
        /// Input value that marks a cell as "do not care".
        /// </summary>
        public static ushort DoNotCare = 0xFFFF;
        /// <summary>
        /// initializes a new MapTableRow.
        /// </summary>
        public MapTableRow()
        {
            // Starting with an empty list lets callers such as ResetMapTable add cells directly.
            InputCells = new List<(ushort, bool)>();
        }

        /// <summary>
        /// Gets or sets the active output value.
        /// </summary>
        public ushort OutputValue { get; set; }

        /// <summary>
        /// Gets or sets the collection of input cells for a row.
        /// </summary>
        public List<(ushort InputValue, bool StartsSet)> InputCells { get; set; }
    }
}
