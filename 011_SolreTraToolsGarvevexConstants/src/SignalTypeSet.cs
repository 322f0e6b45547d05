namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of signal in the signals list of a device package (the "type" attribute). No file gives the numbers: they are given in order.
    /// </summary>
    public enum SignalTypeSet : ushort
    {

    }
}
