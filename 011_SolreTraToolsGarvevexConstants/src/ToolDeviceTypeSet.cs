namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Kinds of device a tool works on. No file gives the numbers: they are given in order.
    /// </summary>
    public enum ToolDeviceTypeSet : ushort
    {
        Controller = 0,
        FunctionBlock = 1
    }
}
