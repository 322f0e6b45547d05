#region Using

using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Common;

#endregion

namespace SolreTra.Tools.Useful.Extensions {
	/// <summary>
	///     Provides static class that contains extension methods for the <see cref="IEnumerable" /> and
	///     <see cref="IEnumerable{T}" />.
	/// </summary>
	public static class EnumerableExtensions {
		/// <summary>
		///     Method that returns a value indicating whether the sequence has no elements.
		/// </summary>
		/// <exception cref="ArgumentNullException">source is null.</exception>
		/// <typeparam name="T">The type of the elements of source.</typeparam>
		/// <param name="source">The <see cref="IEnumerable{T}" /> to check for emptiness.</param>
		public static bool None<T>(this IEnumerable<T> source) {
			if (source == null) throw new ArgumentNullException(nameof(source));
			return !source.Any();
		}

		/// <summary>Concatenates an item with a sequence of values.</summary>
		/// <returns>A <see cref="IEnumerable{T}" /> that contains the concatenated sequence.</returns>
		/// <param name="source">The first sequence to concatenate.</param>
		/// <param name="item">The item to concatenate to the first sequence</param>
		/// <typeparam name="T">The type of the elements of the input sequences.</typeparam>
		/// <exception cref="ArgumentNullException">source is null.</exception>
		public static IEnumerable<T> Concat<T>(this IEnumerable<T> source, T item) {
			if (source == null) throw new ArgumentNullException(nameof(source));
			foreach (var local in source) yield return local;
			yield return item;
		}

		/// <summary>Appends a sequence of values to another sequence.</summary>
		/// <returns>A <see cref="IEnumerable{T}" /> that contains the concatenated sequence.</returns>
		/// <param name="start">The first sequence to appended.</param>
		/// <param name="end">The sequence to append to the first sequence</param>
		public static IEnumerable<T> Append<T>(this IEnumerable<T> start, IEnumerable<T> end) {
			foreach (var local in start) yield return local;
			foreach (var local in end) yield return local;
		}

		/// <summary>Prepends a sequence of values to another sequence.</summary>
		/// <returns>A <see cref="IEnumerable{T}" /> that contains the concatenated sequence.</returns>
		/// <param name="end">The first sequence to prepended.</param>
		/// <param name="start">The sequence to prepend to the first sequence</param>
		public static IEnumerable<T> Prepend<T>(this IEnumerable<T> end, IEnumerable<T> start) {
			return Append(start, end);
		}

		/// <summary>Method that performs an action on each sequence item.</summary>
		/// <param name="source">The sequence containing items on which the action is performed.</param>
		/// <param name="action">The action to perform on the sequence.</param>
		/// <exception cref="ArgumentNullException">source is null -or- action is null.</exception>
		public static void ForEach<T>(this IEnumerable<T> source, Action<T> action) {
			if (source == null) throw new ArgumentNullException(nameof(source));
			if (action == null) throw new ArgumentNullException(nameof(action));

			foreach (var item in source) action(item);
		}

		/// <summary>
		///     Method that repeats the source sequence values as many times as indicated by the <paramref name="count" />
		///     parameter.
		/// </summary>
		/// <remarks>This method uses deferred execution to execute the method logic over the source sequence.</remarks>
		/// <param name="source">The source sequence to be repeated by a specified number of times.</param>
		/// <param name="count">The number of time the source sequence is to be repeated.</param>
		/// <returns>An <see cref="IEnumerable{T}" /> that repeats the source sequence by the indicated number of times.</returns>
		public static IEnumerable<T> Repeat<T>(this IEnumerable<T> source, int count) {
			for (var iterations = 0; iterations < count; iterations++)
			foreach (var item in source)
				yield return item;
		}

		/// <summary>
		///     Generates a new sequence with with <paramref name="count" /> values missing from
		///     <paramref name="index" /> in the <paramref name="source" /> sequence.
		/// </summary>
		/// <param name="source">The source sequence</param>
		/// <param name="index">The index of the first item in <paramref name="source" /> that is to be removed.</param>
		/// <param name="count">The number of items in the <paramref name="source" /> sequence to remove.</param>
		/// <returns>
		///     An <see cref="IEnumerable{T}" /> that represents the source sequence with <paramref name="count" /> items
		///     removed beginning at <paramref name="index" />.
		/// </returns>
		public static IEnumerable<T> ExceptRange<T>(this IEnumerable<T> source, int index, int count) {
			// Nothing is read until the result is enumerated, and each enumeration runs the source
			// again.
			using (var itr = source.GetEnumerator()) {
				for (var i = 0; i < index; i++) {
					if (!itr.MoveNext()) yield break;
					yield return itr.Current;
				}

				// If the source ends inside the removed range, the result stops at the items
				// before index.
				for (var i = 0; i < count; i++) if (!itr.MoveNext()) yield break;

				while (itr.MoveNext()) yield return itr.Current;
			}
		}

		/// <summary>
		///     Method that combines the <paramref name="enumerables" /> into <paramref name="source" />.
		/// </summary>
		/// <param name="source">The source <see cref="IEnumerable{T}" />.</param>
		/// <param name="enumerables">The <see cref="IEnumerable{T}" /> instances that are to be concatenated together.</param>
		public static IEnumerable<T> Combine<T>(this IEnumerable<T> source, params IEnumerable<T>[] enumerables) {
			foreach (var item in source) yield return item;

			foreach (var enumerable in enumerables)
			foreach (var item in enumerable)
				yield return item;
		}

		/// <summary>
		///     Method that assigns the items of the <see cref="IEnumerable{T}" /> collection to the <see langword="out" />
		///     parameter values.
		/// </summary>
		/// <remarks>
		///     <note type="caution">
		///         The <see cref="IEnumerable{T}" /> will only be iterated once, assigning the first item in the sequence to
		///         <paramref name="item1" />, the second item to <paramref name="item2" />, etc.
		///     </note>
		/// </remarks>
		public static void Assign<T>(this IEnumerable<T> items, out T item1) {
			using (var tor = items.GetEnumerator()) {
				// MoveNext's result is ignored; on a short sequence the remaining out values get
				// whatever Current returns once the enumerator is exhausted.
				tor.MoveNext();
				item1 = tor.Current;
			}
		}

		/// <summary>
		///     Method that assigns the items of the <see cref="IEnumerable{T}" /> collection to the <see langword="out" />
		///     parameter values.
		/// </summary>
		/// <remarks>
		///     <note type="caution">
		///         The <see cref="IEnumerable{T}" /> will only be iterated once, assigning the first item in the sequence to
		///         <paramref name="item1" />, the second item to <paramref name="item2" />, etc.
		///     </note>
		/// </remarks>
		public static void Assign<T>(this IEnumerable<T> items, out T item1, out T item2) {
			using (var tor = items.GetEnumerator()) {
				tor.MoveNext();
				item1 = tor.Current;
				tor.MoveNext();
				item2 = tor.Current;
			}
		}

		/// <summary>
		///     Method that assigns the items of the <see cref="IEnumerable{T}" /> collection to the <see langword="out" />
		///     parameter values.
		/// </summary>
		/// <remarks>
		///     <note type="caution">
		///         The <see cref="IEnumerable{T}" /> will only be iterated once, assigning the first item in the sequence to
		///         <paramref name="item1" />, the second item to <paramref name="item2" />, etc.
		///     </note>
		/// </remarks>
		public static void Assign<T>(this IEnumerable<T> items, out T item1, out T item2, out T item3) {
			using (var tor = items.GetEnumerator()) {
				tor.MoveNext();
				item1 = tor.Current;
				tor.MoveNext();
				item2 = tor.Current;
				tor.MoveNext();
				item3 = tor.Current;
			}
		}

		/// <summary>
		///     Method that assigns the items of the <see cref="IEnumerable{T}" /> collection to the <see langword="out" />
		///     parameter values.
		/// </summary>
		/// <remarks>
		///     <note type="caution">
		///         The <see cref="IEnumerable{T}" /> will only be iterated once, assigning the first item in the sequence to
		///         <paramref name="item1" />, the second item to <paramref name="item2" />, etc.
		///     </note>
		/// </remarks>
		public static void Assign<T>(this IEnumerable<T> items, out T item1, out T item2, out T item3, out T item4) {
			using (var tor = items.GetEnumerator()) {
				tor.MoveNext();
				item1 = tor.Current;
				tor.MoveNext();
				item2 = tor.Current;
				tor.MoveNext();
				item3 = tor.Current;
				tor.MoveNext();
				item4 = tor.Current;
			}
		}

		/// <summary>
		///     Method that assigns the items of the <see cref="IEnumerable{T}" /> collection to the <see langword="out" />
		///     parameter values.
		/// </summary>
		/// <remarks>
		///     <note type="caution">
		///         The <see cref="IEnumerable{T}" /> will only be iterated once, assigning the first item in the sequence to
		///         <paramref name="item1" />, the second item to <paramref name="item2" />, etc.
		///     </note>
		/// </remarks>
		public static void Assign<T>(this IEnumerable<T> items, out T item1, out T item2, out T item3, out T item4,
			out T item5) {
			using (var tor = items.GetEnumerator()) {
				tor.MoveNext();
				item1 = tor.Current;
				tor.MoveNext();
				item2 = tor.Current;
				tor.MoveNext();
				item3 = tor.Current;
				tor.MoveNext();
				item4 = tor.Current;
				tor.MoveNext();
				item5 = tor.Current;
			}
		}

		/// <summary>
		///     Method that tests whether the sequence <paramref name="a" /> values start with the sequence <paramref name="b" />
		///     values.
		/// </summary>
		public static bool StartsWith<T>(this IEnumerable<T> a, IEnumerable<T> b) {
			using (var ator = a.GetEnumerator())
			using (var btor = b.GetEnumerator())
				while (btor.MoveNext()) {
					if (!ator.MoveNext()) return false;
					// ator.Current must be non-null here or Equals throws; an empty b always
					// yields true.
					if (!ator.Current.Equals(btor.Current)) return false;
				}

			return true;
		}

		/// <summary>
		///     Wraps the <paramref name="source" /> <see cref="IEnumerable{T}" /> in an
		///     <see cref="IEnumerableWrapper{T}" /> object.
		/// </summary>
		/// <remarks>
		///     <note type="information">
		///         <see cref="IEnumerableWrapper{T}" /> does not prevent indirect modification of the source sequence.
		///         Indirect Modification is the modification of the source sequence by accessing and modifying it indirectly.
		///         For example, if you wrap an <see cref="Array" /> with <see cref="IEnumerableWrapper{T}" /> and then
		///         modify the source array through the wrapper, the wrapper will be affected:
		///         <blockquote>
		///             <code>
		/// 				int[] array;
		/// 			</code>
		///         </blockquote>
		///     </note>
		/// </remarks>
		public static IEnumerable<T> Wrap<T>(this IEnumerable<T> source) {
			return new IEnumerableWrapper<T>(source);
		}

		/// <summary>
		///     Wraps the <paramref name="source" /> <see cref="IEnumerable" /> in an
		///     <see cref="IEnumerableWrapper" /> object.
		/// </summary>
		public static IEnumerable Wrap(this IEnumerable source) {
			return new IEnumerableWrapper(source);
		}

		/// <summary>
		///     Returns the zero-based index of the item that passes the test indicated by the
		///     <paramref name="predicate" /> parameter, or -1 if there are no items that pass
		///     the test.
		/// </summary>
		public static int IndexOf<T>(this IEnumerable<T> source, Func<T, bool> predicate) {
			var index = -1;
			foreach (var item in source) {
				index++;
				if (predicate(item)) return index;
			}

			return -1; // not found!
		}

		/// <summary>
		///     Returns the zero-based index of the last item that passes the test indicated by the
		///     <paramref name="predicate" /> parameter, or -1 if there are no items that pass
		///     the test or if the sequence is empty.
		/// </summary>
		public static int LastIndexOf<T>(this IEnumerable<T> source, Func<T, bool> predicate) {
			var last = -1;
			var index = -1;

			foreach (var item in source) {
				index++;
				if (predicate(item)) last = index;
			}

			return last;
		}

		/// <summary>
		///     Returns the last <paramref name="count" /> values in <paramref name="source" />.
		/// </summary>
		/// <remarks>
		///     If the sequence contains fewer than <paramref name="count" /> items, a
		///     <paramref name="valueIfMissing" /> value is inserted at the beginning of the sequence for
		///     each missing item.
		/// </remarks>
		public static IEnumerable<T> Last<T>(this IEnumerable<T> source, int count, T valueIfMissing) {
			// The source is enumerated more than once (Count, Skip, then PadLeft), so it must give
			// the same items each time. With 2 items and count 4 this yields two valueIfMissing
			// values followed by both items.
			return source.Skip(source.Count() - count).Take(count).PadLeft(count, valueIfMissing);
		}

		/// <summary>
		///     Returns the last <paramref name="count" /> values in <paramref name="source" />.
		/// </summary>
		/// <remarks>
		///     If the sequence contains fewer than <paramref name="count" /> items, the returned sequence contains as
		///     many items as the sequence contains.
		/// </remarks>
		public static IEnumerable<T> Last<T>(this IEnumerable<T> source, int count) {
			var length = source.Count();
			// When count exceeds the length, Skip gets a negative count, which skips nothing, so
			// every item is returned.
			foreach (var e in source.Skip(length - count).Take(count)) yield return e;
		}

		/// <summary>
		///     Method that inserts a number of padding characters at the beginning of <paramref name="source" /> to pad the
		///     sequence to the left until is has a minimum length of <paramref name="count" />.
		/// </summary>
		/// <remarks>
		///     If the sequence already as <paramref name="count" /> or more items, the returned sequence is the same as the
		///     <paramref name="source" /> value, unpadded.
		/// </remarks>
		public static IEnumerable<T> PadLeft<T>(this IEnumerable<T> source, int count, T padValue) {
			// Counting enumerates the source once before the items are read again, so a source
			// that can only be read once loses its items.
			var length = source.Count();
			for (var i = 0; i < count - length; i++) yield return padValue;

			foreach (var item in source) yield return item;
		}

		/// <summary>
		///     Method that inserts a number of padding characters at the end of <paramref name="source" /> to pad the
		///     sequence to the right until is has a minimum length of <paramref name="count" />.
		/// </summary>
		/// <remarks>
		///     If the sequence already has <paramref name="count" /> or more items, the returned sequence contains the
		///     same items as the <paramref name="source" /> value.
		/// </remarks>
		public static IEnumerable<T> PadRight<T>(this IEnumerable<T> source, int count, T padValue) {
			var i = 0;
			foreach (var item in source) {
				yield return item;
				i++;
			}

			while (i++ < count) yield return padValue;
		}

		/// <summary>
		///     Method the returns a new sequence with specified pad values trimmed off of the start of the
		///     <paramref name="source" /> sequence.
		/// </summary>
		public static IEnumerable<T> TrimLeft<T>(this IEnumerable<T> source, Func<T, bool> test) {
			return source.SkipWhile(test);
		}

		/// <summary>
		///     Method the returns a new sequence with specified pad values trimmed off of the end of the
		///     <paramref name="source" /> sequence.
		/// </summary>
		public static IEnumerable<T> TrimRight<T>(this IEnumerable<T> source, Func<T, bool> test) {
			// The whole sequence is buffered, because a trailing run can only be recognised once
			// the end is reached.
			var buffer = source.ToArray();
			var index = buffer.Length - 1;
			while (index >= 0)
				if (test(buffer[index]))
					index--;
				else
					break;

			for (int i = 0; i <= index; i++) yield return buffer[i];
		}

		/// <summary>
		///     Method the returns a new sequence with specified pad values trimmed off of the start and end of the given
		///     <paramref name="source" /> sequence.
		/// </summary>
		public static IEnumerable<T> Trim<T>(this IEnumerable<T> source, Func<T, bool> test) {
			return source.TrimLeft(test).TrimRight(test);
		}

		/// <summary>
		///     Method that returns the first item in the given sequence, and if the sequence is empty, the
		///     <paramref name="defaultValue" />.
		/// </summary>
		public static T FirstOrValue<T>(this IEnumerable<T> source, T defaultValue) {
			// None and First each start a new enumeration, so the source is read twice.
			if (source.None()) return defaultValue;
			return source.First();
		}

		/// <summary>
		///     Converts the <paramref name="enumerable" /> to a <see cref="IndexableEnumerable{T}" /> that represents the
		///     given <paramref name="enumerable" /> argument.
		/// </summary>
		public static IndexableEnumerable<T> ToIndexable<T>(this IEnumerable<T> enumerable) {
			return new IndexableEnumerableWrapperForIEnumerable<T>(enumerable);
		}

		/// <summary>
		///     Determines whether two sequences are equal by comparing their items with
		///     <see cref="ValueEquatableEqualityComparer{T}" />.
		/// </summary>
		public static bool SequenceValueEqual<T>(this IEnumerable<T> enumerable,
			IEnumerable<T> other) {
			return enumerable.SequenceEqual(other, ValueEquatableEqualityComparer<T>.Instance);
		}

		/// <summary>
		///     Computes a hash code for the sequence from the value hash codes of its items.
		/// </summary>
		public static int GetValueHashCode<T>(this IEnumerable<T> enumerable, bool orderIndependent = false) {
			if (orderIndependent == false) {
				// A null sequence throws on foreach; an empty one returns the seed unchanged.
				int hashCode = -1960412144;
				var comparer = ValueEquatableEqualityComparer<T>.Instance;
				foreach (T item in enumerable) {
					// The multiply is unchecked and wraps on overflow, which is intended for hash
					// mixing.
					hashCode = hashCode * -1521134295 + comparer.GetHashCode(item);
				}
				return hashCode;
			} else {
				int hashCode = -1960412144;
				var comparer = ValueEquatableEqualityComparer<T>.Instance;
				foreach (T item in enumerable) {
					// XOR is order independent, but equal items cancel in pairs: {x, x} hashes the
					// same as an empty sequence.
					hashCode = hashCode ^ comparer.GetHashCode(item);
				}
				return hashCode;
			}
		}

		/// <summary>
		///     Computes a hash code for the sequence using the given <paramref name="equalityComparer" />.
		/// </summary>
		public static int GetEnumerableHashCode<T>(this IEnumerable<T> enumerable,
			IEqualityComparer<T> equalityComparer, bool orderIndependent = false) {
			if (orderIndependent == false) {
				int hashCode = -1960412144;
				foreach (T item in enumerable) {
					hashCode = hashCode * -1521134295 + equalityComparer.GetHashCode(item);
				}
				return hashCode;
			} else {
				int hashCode = -1960412144;
				foreach (T item in enumerable) {
					hashCode = hashCode ^ equalityComparer.GetHashCode(item);
				}
				return hashCode;
			}
		}

		/// <summary>
		/// The enumerator is neither reset nor disposed, and it can only be walked once, so only
		/// the first enumeration of the result returns items.
		/// </summary>
		public static IEnumerable<T> ToEnumerable<T>(this IEnumerator<T> enumerator) {
			while (enumerator.MoveNext()) yield return enumerator.Current;
		}
	}
}
