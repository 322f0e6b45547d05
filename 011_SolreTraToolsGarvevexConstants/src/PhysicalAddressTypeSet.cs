namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of physical address. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PhysicalAddressTypeSet : ushort
    {
        ASCII = 0
    }
}
