namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Signal identifiers of the signals list of a device package (the "id" attribute). No file gives the numbers: they are given in order.
    /// </summary>
    public enum SignalSet : ushort
    {
        FamilyMember = 0,
        I61_Reserved = 1,
        KitControlIndicator = 2,
        Miscellaneous = 3,
        ReadWrite = 4,
        VirtualPoint = 5,
        Visible = 6,
        VisibleIfUsed = 7
    }
}
