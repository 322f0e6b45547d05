namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Data types of a block port; 005 gives Boolean as 1 and Enum as 2. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PortDataTypeSet : ushort
    {
        Analog = 0,
        Boolean = 1,
        Enum = 2,
        AnalogInput = 3,
        AnalogPortDataType = 4,
        Binary = 5,
        BinaryInput = 6,
        BinaryOutput = 7,
        BinaryPortDataType = 8,
        Double = 9,
        Float = 10,
        Int = 11,
        Mct = 12,
        MultiStatePortDataType = 13,
        Multistate = 14,
        Negated = 15,
        NotNegated = 16,
        Numeric = 17,
        Real = 18,
        UnsignedByte = 19
    }
}
