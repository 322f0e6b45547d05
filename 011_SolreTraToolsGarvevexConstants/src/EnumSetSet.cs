namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Identifiers of enumeration sets as the StatesText attribute of a hardware point gives them. No file gives the numbers: they are given in order.
    /// </summary>
    public enum EnumSetSet : ushort
    {
        DiscCycEnumSet = 0
    }
}
