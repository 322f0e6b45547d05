namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Marks a value element that refers to an object or an attribute of an object.
    /// </summary>
    public interface IReferenceElement
    {
    }
}
