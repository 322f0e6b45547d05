namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>The product the field database belongs to (passed to the simulation MCE).</summary>
    public enum ProductType : ushort
    {
        NAE = 0,
        PCT = 1,
    }
}
