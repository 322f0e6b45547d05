namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of port reference in a port model. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PortReferenceTypeSet : ushort
    {
        Input = 0
    }
}
