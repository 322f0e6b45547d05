namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>How much a device needs a load.</summary>
    public enum NeccessityType
    {
        Unknown = 0,
        Unnecessary,
        Optional,
        Recommended,
        Required,
        Unfeasible,
    }
}
