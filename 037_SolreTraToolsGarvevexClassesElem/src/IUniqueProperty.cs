namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Marks the element that wraps the definition of a property's values.
    /// </summary>
    public interface IUniqueProperty
    {
    }
}
