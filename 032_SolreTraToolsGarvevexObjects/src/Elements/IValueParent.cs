/*
 * Declares a holder of one value that can return itself as an element.
 */
namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    public interface IValueParent
    {
        IValue Value { get; set; }

        ObjectElement AsObjectElement();
    }
}
