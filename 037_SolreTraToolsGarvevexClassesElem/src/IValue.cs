namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    /// <summary>
    /// Marks a class data element that holds a value (a default value or a part of one).
    /// </summary>
    public interface IValue
    {
    }
}
