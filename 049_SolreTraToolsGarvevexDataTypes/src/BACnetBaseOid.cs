namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Classes of the BACnet base objects that every device has.
    /// </summary>
    public static class BACnetBaseOid
    {
        /// <summary>
        /// The device object, which stands for the whole device (BACnet object type 8).
        /// </summary>
        public const ClassId SystemObject = ClassId.Device;
    }
}
