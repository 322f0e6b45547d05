namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Members of the two-state enumeration set (EnumSet.TwoState). No file gives the numbers: they are given in order.
    /// </summary>
    public enum TwoStateSet : ushort
    {

    }
}
