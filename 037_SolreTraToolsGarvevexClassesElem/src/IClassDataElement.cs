namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Marks an element of the class data.
    /// </summary>
    public interface IClassDataElement
    {
    }
}
