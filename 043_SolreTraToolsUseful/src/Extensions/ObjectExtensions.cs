namespace SolreTra.Tools.Useful.Extensions
{
    using System;

    /// <summary>
    /// Extensions for any value.
    /// </summary>
    public static class ObjectExtensions
    {
        /// <summary>
        /// Tells whether the value is not null.
        /// </summary>
        public static bool IsNotNull<T>(this T value) => value != null;

        /// <summary>
        /// Tells whether the object is not a <typeparamref name="T"/>.
        /// </summary>
        public static bool IsNot<T>(this object value) => !(value is T);

        /// <summary>
        /// Gives the result of <paramref name="convert"/> on the value.
        /// </summary>
        public static TResult To<T, TResult>(this T value, Func<T, TResult> convert) => convert(value);

        /// <summary>
        /// Runs <paramref name="action"/> <paramref name="count"/> times.
        /// </summary>
        public static void Times(this int count, Action action)
        {
            for (var i = 0; i < count; i++)
            {
                action();
            }
        }
    }
}
