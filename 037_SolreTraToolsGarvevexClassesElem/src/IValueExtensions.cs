/*
 * Casts an IValue to a more specific IValue type; a mismatched type throws InvalidCastException.
 */
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    public static class IValueExtensions
    {
        public static T As<T>(this IValue value) where T: IValue
        {
            return (T) value;
        }
    }
}
