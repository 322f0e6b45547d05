namespace SolreTra.Garvevex.Xms
{
    /// <summary>A reference to a modifiable JSON blob (IXmsCommandFactory).</summary>
    public class ModifiableJsonBlobReference
    {
    }
}
