/*
 * Declares an empty, sealed marker attribute that carries no data of its own.
 */
namespace Microsoft.CodeAnalysis
{
    sealed class EmbeddedAttribute : global::System.Attribute
    {
        public EmbeddedAttribute()
        {
        }
    }
}
