namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of peer reference. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PeerReferenceTypeSet : ushort
    {
        LOCAL = 0
    }
}
