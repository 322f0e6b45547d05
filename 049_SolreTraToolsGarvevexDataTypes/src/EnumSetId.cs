namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Identifies an enumeration set of an <see cref="EnumMember"/> or a <see cref="BitString"/>;
    /// the numbers are those of 011's EnumSet.
    /// </summary>
    public enum EnumSetId : ushort
    {
        /// <summary>
        /// 054 reads the controller status as set 25 and under this name.
        /// </summary>
        JalberioSystemStatus = 25,
        /// <summary>
        /// No file gives this set's number (011's EnumSet has no such set): it is assigned.
        /// </summary>
        BackgroundAutoTransferControlStatuses = 60000
    }
}
