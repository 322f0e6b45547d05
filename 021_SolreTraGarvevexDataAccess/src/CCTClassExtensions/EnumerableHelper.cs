using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
	/// <summary>
	/// Extension methods for the System.Collection.IEnumerable interface.
	/// </summary>
	public static class EnumerableHelper
	{
		/// <summary>
		/// Allows the iteration of every element of the System.Collection.IEnumerable collection and performs an action on each element.
		/// </summary>
		/// <typeparam name="T">Type of element the System.Collection.IEnumerable array contains.</typeparam>
		/// <param name="source">System.Collection.IEnumerable collection which an action is called on every item in.</param>
		/// <param name="action">Method signature for the method which performs the action on any given item in the System.Collection.IEnumerable collection.</param>
		public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
		{
			// read through every item in the collection.
			foreach (T item in source)
			{
				// call the supplied action on the current item.
				action(item);
			}
		}

		/// <summary>
		/// Allows the iteration of every element of the System.Collection.IEnumerable collection and performs an action on each element.
		/// </summary>
		/// <typeparam name="T">Type of element the System.Collection.IEnumerable array contains.</typeparam>
		/// <param name="source">System.Collection.IEnumerable collection which an action is called on every item in.</param>
		/// <param name="action">Method signature for the method which performs the action on any given item in the System.Collection.IEnumerable collection.</param>
		public static void ForEach<T>(this IEnumerable<T> source, Action<T, int> action)
		{
			// track the current index in the collection.
			int index = 0;

			// add enumerator walking the collection.
			foreach (T item in source)
			{
				// The index is zero-based and follows enumeration order, so the first item gets 0.
				action(item, index++);
			}
		}

		/// <summary>
		/// Always returns a new array of min(Length, count) items. Taking 5 from a 3-item array
		/// copies all 3, and a count of 0 gives an empty array.
		/// </summary>
		public static T[] Take<T>(this T[] source, int count)
		{
			if (count < 0)
			{
				throw new ArgumentOutOfRangeException("count must be non-negative");
			}

			int resultCount = Math.Min(source.Length, count);
			T[] result = new T[resultCount];
			for (int i = 0; i < resultCount; i++)
			{
				result[i] = source[i];
			}
			return result;
		}

		/// <summary>
		/// Maps element by element into a new array of the same length; an empty source gives an
		/// empty array.
		/// </summary>
		public static TResult[] Select<TSource, TResult>(this TSource[] source, Func<TSource, TResult> selector)
		{
			TResult[] result = new TResult[source.Length];
			for (int i = 0; i < source.Length; i++)
			{
				result[i] = selector(source[i]);
			}
			return result;
		}

		/// <summary>
		/// Creates the list for a key on first use, then appends. Calling AddValue(d, "a", 1) twice
		/// leaves d["a"] holding [1, 1].
		/// </summary>
		public static void AddValue<K, V, VItem>(this IDictionary<K, V> source, K key, VItem item) where V : IList<VItem>, new()
		{
			if (!source.ContainsKey(key))
			{
				source.Add(key, new V());
			}
			source[key].Add(item);
		}
	}
}
