namespace SolreTra.Tools.Garvevex.Objects.Text
{
    /// <summary>
    /// A source of texts looked up by key.
    /// </summary>
    public interface IStringResourceSource
    {
        bool Contains(string key);

        string Get(string key);
    }
}
