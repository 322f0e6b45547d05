namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// The class part of a <see cref="BACoid"/>, from 0 to 1023; 0 to 127 are the BACnet object
    /// types.
    /// </summary>
    public enum ClassId : ushort
    {
        Device = 8,
        DeviceObject = 8
    }
}
