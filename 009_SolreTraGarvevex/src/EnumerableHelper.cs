namespace SolreTra.Garvevex
{
	using System.Collections;
	using System.Collections.Generic;
	using System.Linq;
	using System.Text;

	/// <summary>Helper methods that are aimed at Enumerables.</summary>
    public static class EnumerableHelper
    {
		/// <summary>
		/// Determines whether the specified <paramref name="col2" />, is equal to this
		/// <see cref="IEnumerable" />.
		/// </summary>
		/// <param name="col2">The object to compare with the current object.</param>
		/// <returns>
		/// <c>true</c> if the specified <see cref="object" /> is equal to this instance; otherwise,
		/// <c>false</c>.
		/// </returns>
		public static bool Equals(IEnumerable col1, IEnumerable col2)
		{
			// Two references to the same sequence, including two nulls, count as equal without
			// enumerating either one.
			if (ReferenceEquals(col1, col2))
			{
				return true;
			}

			// Only one side can be null here, and null never equals a sequence, not even an empty
			// one.
			if (col1 == null || col2 == null)
			{
				return false;
			}

			var e = col1.GetEnumerator();
			var e2 = col2.GetEnumerator();

			var areLeft = e.MoveNext();
			var areRight = e2.MoveNext();

			// Elements are compared pairwise in order with object.Equals, so boxed values compare
			// by value and a null element equals only a null element.
			while (areLeft && areRight)
			{
				if (!Equals(e.Current, e2.Current))
				{
					return false;
				}

				areLeft = e.MoveNext();
				areRight = e2.MoveNext();
			}

			// After the loop, at least one side has run out. The sequences are equal only if both
			// ran out together, so a shorter prefix never matches.
			return areLeft == areRight;
		}

		/// <summary>
		/// Determines whether the specified <paramref name="col2" />, is equal to this
		/// <see cref="ICollection" />.
		/// </summary>
		/// <param name="col2">The object to compare with the current object.</param>
		/// <returns>
		/// <c>true</c> if the specified <see cref="object" /> is equal to this instance; otherwise,
		/// <c>false</c>.
		/// </returns>
		internal static bool Equals(ICollection col1, ICollection col2)
		{
			if (ReferenceEquals(col1, col2))
			{
				return true;
			}

			if (col1 == null || col2 == null)
			{
				return false;
			}

			// Comparing counts first rejects collections of different lengths without enumerating
			// them.
			return col1.Count == col2.Count && Equals((IEnumerable)col1, (IEnumerable)col2);
		}

		/// <summary>Converts the specified values into a string joined by the specified separator</summary>
		/// <typeparam name="T">The type of elements in the collection</typeparam>
		/// <param name="collection">The collection of elements to convert.</param>
		/// <returns>A readable string of the contents of the enumerable.</returns>
		public static string ToString<T>(IEnumerable<T> collection)
		{
			var bldr = new StringBuilder();
			bldr.Append("{");

			var isFirst = true;
			// Elements are joined with ", " inside braces. For example { 1, 2 } gives "{1, 2}",
			// and an empty sequence gives "{}".
			foreach (var val in collection)
			{
				if (!isFirst)
				{
					bldr.Append(", ");
				}

				bldr.Append(val);
				isFirst = false;
			}

			bldr.Append("}");

			return bldr.ToString();
		}

		/// <summary>
		/// Gets the hash code of the <paramref name="items" /> sequence of items.
		/// </summary>
		/// <typeparam name="T">The type of collection elements.</typeparam>
		/// <param name="items">The collection of items.</param>
		/// <returns>An integer unique to the overall structure of <paramref name="items" />.</returns>
		public static int GetHashCode<T>(IEnumerable<T> items)
		{
			// A null sequence hashes to 0. An empty sequence hashes to 0x11 (17), so the two stay
			// distinguishable.
			if (items == null)
			{
				return 0;
			}

			var hash = 0x11;
			foreach (var item in items)
			{
				// Each step multiplies the running hash by 20 (hash + 19*hash) and adds the
				// element hash, so order matters. Null elements add 0. Overflow wraps silently in
				// an unchecked context.
				hash += 0x13 * hash + (Equals(item, null) ? 0 : item.GetHashCode());
			}

			return hash;
		}
    }
}
