namespace SolreTra.Tools.Useful.Common
{
    /// <summary>Represents a value object, which contains at least one value itself.
    /// <para>Provides the semantics for object equality by comparing the values it contains instead of directly comparing the objects themselves.</para></summary>
    /// <typeparam name="T">The type of value object being compared.</typeparam>
    public interface IValueEquatable<T> : IValueHashable
    {
        /// <summary>
        /// Compares contained values instead of references.
        /// </summary>
        bool ValueEquals(T other);
    }
}
