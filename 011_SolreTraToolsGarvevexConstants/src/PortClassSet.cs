namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Classes of block port, as a port's typical direction attribute gives them. No file gives the numbers: they are given in order.
    /// </summary>
    public enum PortClassSet : ushort
    {
        ControlPointI1 = 0
    }
}
