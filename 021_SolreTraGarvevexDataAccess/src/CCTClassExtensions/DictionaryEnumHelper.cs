/*
 * Extension methods that turn enum members into their numbers, as a ushort or as invariant-culture
 * text, and turn a nullable number into a nullable ClassId. Two collection extensions pass
 * straight on to CCTClassExtensions.EnumerableHelper, so code importing this namespace can call
 * them as extensions.
 */
using System;
using System.Globalization;

namespace SolreTra.Garvevex.DataAccess.ClassExtensions
{
    /// <summary>The numbers of the dictionary enums (class ids, attribute ids, status codes).</summary>
    public static class DictionaryEnumHelper
    {
        public static ushort AsUShort(this Enum value)
        {
            // Convert.ToUInt16 throws OverflowException for a member whose value is negative or
            // above 65535.
            return Convert.ToUInt16(value, CultureInfo.InvariantCulture);
        }

        public static string AsNumericString(this Enum value)
        {
            // Invariant culture keeps the digits free of any culture-specific formatting.
            return AsUShort(value).ToString(CultureInfo.InvariantCulture);
        }

        public static GarvevexIII.Constants.ClassId? AsClassId(this ushort? value)
        {
            // Null stays null. Any other number is cast to ClassId even if no member has that
            // value.
            return value.HasValue ? (GarvevexIII.Constants.ClassId?)value.Value : null;
        }
    }

    /// <summary>The collection helpers of CCTClassExtensions, for the code that imports this namespace.</summary>
    public static class EnumerableExtensions
    {
        public static void ForEach<T>(this System.Collections.Generic.IEnumerable<T> source, Action<T> action)
        {
            CCTClassExtensions.EnumerableHelper.ForEach(source, action);
        }

        public static void AddValue<K, V, VItem>(this System.Collections.Generic.IDictionary<K, V> source, K key, VItem item) where V : System.Collections.Generic.IList<VItem>, new()
        {
            CCTClassExtensions.EnumerableHelper.AddValue<K, V, VItem>(source, key, item);
        }
    }
}
