namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of block port. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PortTypeSet : ushort
    {
        Analog = 0,
        AttributeType = 1,
        Coupled = 2,
        HardwarePoint = 3,
        IO = 4,
        IOType = 5,
        IP = 6,
        IntegerCounter = 7,
        Native = 8,
        ObjectReference = 9,
        ProgrammableSlots = 10,
        Sensor = 11,
        Value = 12
    }
}
