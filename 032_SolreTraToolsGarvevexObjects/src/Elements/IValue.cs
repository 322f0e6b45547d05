namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Marks an object element that holds a value of a property (a data value or a part of one).
    /// </summary>
    public interface IValue
    {
    }
}
