using SolreTra.Tools.Useful.Collections;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Packaging {
	[DebuggerDisplay("{DebuggerDisplay,nq}")]
	[DebuggerTypeProxy(typeof(UniqueIdentifierDebuggerProxy))]
	public class UniqueIdentifier : IEnumerable<KeyValuePair<string, string>>, IEquatable<UniqueIdentifier>{
		/// <summary>
		/// The split limit of 2 in Parse splits only on the first '=', so values may contain '='.
		/// </summary>
		private static readonly char[] IdentifierDelimiter = { '=' };
		/// <summary>
		/// A one-to-many ordered dictionary, meaning that there can be multiple values for every unique key.
		/// </summary>
		OneToManyOrderedDictionary<string, string> Items { get; set; }

		/// <summary>
		/// Holds all keys that define the uniqueness of this unique identifier. Keys may have multiple values in <see cref="Items"/>
		/// but the combination of values and keys in this list create a unique identifier.
		/// </summary>
		SortedSet<string> UniqueIdentifiers { get; set; }

		/// <summary>
		/// Gets a set of all entries of this <see cref="UniqueIdentifier"/>.
		/// </summary>
		public UniqueIdentifierEntries Entries {
			get {
				// Each read builds a new view over this instance's entries rather than a copy, so
				// later calls to Add are visible through it.
				return new UniqueIdentifierEntries(this, key => true);
			}
		}

		/// <summary>
		/// Gets all entries of this <see cref="UniqueIdentifier"/> that are not defining uniqueness.
		/// </summary>
		public UniqueIdentifierEntries NonUniqueEntries {
			get {
				// The predicate reads UniqueIdentifiers when the view is enumerated, not when the
				// view is created.
				return new UniqueIdentifierEntries(this, key => !UniqueIdentifiers.Contains(key));
			}
		}

		/// <summary>
		/// Gets all entries of this <see cref="UniqueIdentifier"/> that are uniquely defining parts.
		/// </summary>
		public UniqueIdentifierEntries UniqueEntries {
			get {
				return new UniqueIdentifierEntries(this, key => UniqueIdentifiers.Contains(key));
			}
		}

		/// <summary>
		/// Creates a new empty unique identifier.
		/// </summary>
		public UniqueIdentifier() {
			Items = new OneToManyOrderedDictionary<string, string>();
			UniqueIdentifiers = new SortedSet<string>();
		}

		/// <summary>
		/// Retrieves all values of a given key. You can specify whether the key has unique values or not. If the key is not found
		/// an empty enumerable is returned.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="unique"><code>True</code>: the key is overriding all other values, <code>False</code> all values are valid for this id.</param>
		/// <returns></returns>
		public IEnumerable<string> this[string key, bool unique] {
			get {
				// Returns null, not an empty sequence, when the key's uniqueness differs from the
				// requested flag and also when the key is absent.
				if ((unique && !UniqueIdentifiers.Contains(key)) || (!unique && UniqueIdentifiers.Contains(key)))
					return null;

				if (Items.TryGetValues(key, out EquatableList<string> values)) {

					return values;

				}
				return null;
			}
		}

		/// <summary>
		/// Retrieves all values of a unique or non-unique key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <returns></returns>
		public IEnumerable<string> this[string key] {
			get {
				if (Items.TryGetValues(key, out EquatableList<string> values)) {
					return values;
				}
				return null;
			}
		}

		/// <summary>
		/// Adds a key and a value one-to-many relationship and allows to specify whether this key will define part of the uniqueness of this identifier.
		/// </summary>
		/// <param name="key">Key.</param>
		/// <param name="value">Value of the key.</param>
		/// <param name="uniqueIdentifier">Whether this key should be part of the unique ID.</param>
		public void Add(string key, string value, bool uniqueIdentifier) {
			// A key may be added repeatedly; each call appends one more value under it.
			Items.Add(key, value);
			// The unique flag is only ever set, never cleared. Once a key is unique, all of its
			// values count as unique, including values added later with false.
			if (uniqueIdentifier) {
				UniqueIdentifiers.Add(key);
			}
		}

		/// <summary>
		/// Returns true or false depending on whether there is a unique key in this identifier.
		/// </summary>
		/// <param name="uniqueKey">Unique key to search for.</param>
		/// <returns></returns>
		public Match HasUniqueKey(string uniqueKey) {
			if (UniqueIdentifiers.Contains(uniqueKey))
				return new Match(this, true);
			else
				return new Match(this, false);
		}

		/// <summary>
		/// Returns <code>True</code> if the key is contained in the identifier, <code>False</code> otherwise.
		/// </summary>
		/// <param name="key">Key to search for.</param>
		/// <returns></returns>
		public Match Has(string key) {
			if (Items.Keys.Contains(key))
				return new Match(this, true);
			else
				return new Match(this, false);
		}

		/// <summary>
		/// Returns <code>True</code> if the key value pair is in the identifier, <code>False</code> otherwise.
		/// </summary>
		/// <param name="key">Key to search for.</param>
		/// <param name="value">Value to search for.</param>
		/// <returns></returns>
		public Match Has(string key, string value) {
			if (Items.Contains(key, value))
				return new Match(this, true);
			else
				return new Match(this, false);
		}

		/// <summary>
		/// Enumaretes through all defined terms of this file.
		/// </summary>
		/// <returns></returns>
		public IEnumerator<KeyValuePair<string, string>> GetEnumerator() {

			// Flattens to one pair per value, so key k with values a and b yields (k,a) then
			// (k,b).
			foreach (KeyMultiValuePair<string, string> kve in Items)
				foreach (string value in kve.Values)
					yield return new KeyValuePair<string, string>(kve.Key, value);

		}

		/// <summary>
		/// Explicitly defined <see cref="IEnumerable.GetEnumerator"/>
		/// </summary>
		/// <returns></returns>
		IEnumerator IEnumerable.GetEnumerator() {
			return GetEnumerator();
		}

		/// <summary>
		/// Returns whether this unique identifier is included by a parent unique identifier. Only the unique entries of this id will be considered.
		/// </summary>
		/// <param name="identifier">Parent identifier to compare with.</param>
		/// <param name="onlyUniqueKeys">Parent keys must be unique as well. If this is <code>false</code> the parent identifier can have overrules.</param>
		/// <returns>True or false.</returns>
		public bool Includes(UniqueIdentifier identifier, bool onlyUniqueKeys = false) {

			foreach (KeyValuePair<string, string> uniqueEntry in this) {

				if(UniqueIdentifiers.Contains(uniqueEntry.Key))
				{
					// A unique entry needs the parent to mark the same key unique and to hold that
					// exact pair. For example, "*os=win" is included by "*os=win" but not by
					// "os=win".
					if(identifier.HasUniqueKey(uniqueEntry.Key) && identifier.Has(uniqueEntry.Key, uniqueEntry.Value)){
						continue;
					}

					return false;
				}
				else{

					// When onlyUniqueKeys is true, non-unique entries of this identifier are
					// skipped entirely.
					if(onlyUniqueKeys){
						continue;
					}

					if(identifier.Has(uniqueEntry.Key, uniqueEntry.Value))
						continue;

					return false;
				}
			}

			// Reached also when this identifier has no entries, so an empty identifier is included
			// by any parent.
			return true;
		}

		/// <summary>
		/// Parses a uid file.
		/// </summary>
		/// <param name="uidStream">Stream containing the uid content.</param>
		/// <returns></returns>
		public static UniqueIdentifier Parse(System.IO.Stream uidStream) {
			UniqueIdentifier unique = new UniqueIdentifier();
			// Disposing the reader also closes the stream passed in, so the caller cannot reuse it
			// afterwards.
			using (var reader = new System.IO.StreamReader(uidStream, Encoding.UTF8)) {

				string line;
				while ((line = reader.ReadLine()) != null) {
					// Blank and whitespace-only lines are skipped.
					line = line.Trim();
					if (line != string.Empty) {
						// Key and value are trimmed separately: " *k = a=b " gives "*k" and "a=b".
						string[] kvp = line.Split(IdentifierDelimiter, 2).Select(l => l.Trim()).ToArray();
						if (kvp.Length > 0) {
							if (kvp.Length == 1) {
								// A line without '=' becomes a key with an empty value.
								kvp = new[] { kvp[0], "" };
							}

							bool uniqueIdentifier = false;
							if (kvp[0][0] == '*') {
								uniqueIdentifier = true;
							}

							// Only the single leading '*' is removed; whitespace after it stays in
							// the key.
							unique.Add(kvp[0].Substring(uniqueIdentifier ? 1 : 0), kvp[1], uniqueIdentifier);
						}
					}
				}

			}
			return unique;
		}

		/// <summary>
		/// Parses a uid file contents.
		/// </summary>
		/// <param name="uidString">File contents containing the uid config.</param>
		/// <returns></returns>
		public static UniqueIdentifier Parse(string uidString) {
			// Encodes as UTF-8 to match the encoding Parse(Stream) reads with.
			using (var ms = new System.IO.MemoryStream(Encoding.UTF8.GetBytes(uidString))) {
				return Parse(ms);
			}
		}

		/// <summary>
		/// Returns a string representing this unique identifier. Unique keys will be prefixed with a '*' sign.
		/// </summary>
		/// <returns></returns>
		public override string ToString() {
			StringBuilder sb = new StringBuilder();

			// Writes the format Parse reads. Because Parse trims, leading and trailing whitespace
			// in keys or values does not survive a round trip.
			foreach (var item in this) {

				if (UniqueIdentifiers.Contains(item.Key)) {
					sb.Append('*');
				}

				sb.Append(item.Key);
				sb.Append('=');
				sb.Append(item.Value);
				// Always CRLF, whatever the platform; UniqueIdentifierEntries.ToString uses
				// Environment.NewLine instead.
				sb.Append("\r\n");

			}

			return sb.ToString();
		}

		/// <summary>
		/// Gets a nice debugger display of this unique identifier.
		/// </summary>
		private string DebuggerDisplay {
			get {
				StringBuilder sb = new StringBuilder();

				foreach (var item in this) {

					if (UniqueIdentifiers.Contains(item.Key)) {
						sb.Append('*');
					}

					sb.Append(item.Key);
					sb.Append('=');
					sb.Append(item.Value);
					sb.Append("; ");
				}

				return sb.ToString();
			}
		}

		//Did not find a better way to show all values in the debugger other than to create a debugger
		//proxy that exposes the entries as string array.
		private class UniqueIdentifierDebuggerProxy {
			UniqueIdentifier id;

			public UniqueIdentifierDebuggerProxy(UniqueIdentifier id) {
				this.id = id;
			}

			/// <summary>
			/// RootHidden lists the array elements directly under the identifier in the debugger.
			/// </summary>
			[DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
			public string[] Entries {
				get {
					List<string> entries = new List<string>();

					foreach (var item in id) {
						entries.Add((id.HasUniqueKey(item.Key) ? "*" : "") + item.Key + "=" + item.Value);
					}

					return entries.ToArray();
				}
			}
		}

		/// <summary>
		/// Checks whether this <see cref="UniqueIdentifier"/> is equal to another <see cref="UniqueIdentifier"/>.
		/// Note that this is not necessarily equal to a reference check: Two different instances of <see cref="UniqueIdentifier"/>
		/// could be equal if their entrie's <seealso cref="UniqueIdentifierEntries"/> are equal.
		/// </summary>
		/// <param name="obj">Object to compare with.</param>
		/// <returns></returns>
		public override bool Equals(object obj) {
			return Equals(obj as UniqueIdentifier);
		}

		/// <summary>
		/// Checks whether this <see cref="UniqueIdentifier"/> is equal to another <see cref="UniqueIdentifier"/> typed object.
		/// </summary>
		/// <remarks>
		/// Note that this is not necessarily equal to a reference check: Two different instances of <see cref="UniqueIdentifier"/>
		/// could be equal if their entrie's <seealso cref="UniqueIdentifierEntries"/> are equal. This is a special form of comparing lists
		/// instead of references and will take the order of the list into account.
		/// </remarks>
		/// <param name="other">An object of type <see cref="UniqueIdentifier"/> to compare with.</param>
		/// <returns></returns>
		public bool Equals(UniqueIdentifier other) {
			// Compares all entries without regard to which keys are unique, so "*k=v" equals
			// "k=v".
			return other != null &&
				   EqualityComparer<UniqueIdentifierEntries>.Default.Equals(Entries, other.Entries);
			}

		/// <summary>
		/// Calculates the hash code for this unique identifier. Two unique identifiers
		/// with equal entries will return the same hash code.
		/// </summary>
		/// <returns>Hash code.</returns>
		public override int GetHashCode() {
			// Hashes the same Entries view that Equals compares.
			return 1668274315 + EqualityComparer<UniqueIdentifierEntries>.Default.GetHashCode(Entries);
		}

		/// <summary>
		/// Compares two <see cref="UniqueIdentifier"/> objects for equality. Two identifiers are equal if their entries are equal.
		/// </summary>
		/// <param name="identifier1"></param>
		/// <param name="identifier2"></param>
		/// <returns></returns>
		public static bool operator ==(UniqueIdentifier identifier1, UniqueIdentifier identifier2) {
			// EqualityComparer handles nulls (two nulls are equal, one null is not) and calls
			// Equals, so this operator does not call itself.
			return EqualityComparer<UniqueIdentifier>.Default.Equals(identifier1, identifier2);
		}


		/// <summary>
		/// Checks two <see cref="UniqueIdentifier"/> objects for non-equality. This invokes the equality operator "==".
		/// </summary>
		/// <seealso cref="operator =="/>
		/// <param name="identifier1"></param>
		/// <param name="identifier2"></param>
		/// <returns></returns>
		public static bool operator !=(UniqueIdentifier identifier1, UniqueIdentifier identifier2) {
			return !(identifier1 == identifier2);
		}

		/// <summary>
		/// Used to check whether an identifying pair exists in a unique identifier. This allows you to check whether an identifier has a specific
		/// identifier pair to in a statement like:
		/// </summary>
		/// <example>
		/// if(identifier.Has("Title").Has("Value")){}
		/// </example>
		public class Match {
			/// <summary>
			/// Each check returns a new Match bound to the same identifier; an existing Match never
			/// changes.
			/// </summary>
			bool isMatch;
			UniqueIdentifier id;

			internal Match(UniqueIdentifier id, bool current) {
				this.id = id;
				this.isMatch = current;
			}

			/// <summary>
			/// Returns <code>True</code> if the current unique identifier contains a unique key and if the id in addition has the
			/// previous Match() call. Whenever the previous match was <code>False</code> this call will also return <code>False</code>.
			/// </summary>
			/// <param name="key">Key to search for.</param>
			/// <returns></returns>
			public Match Has(string key) {

				// Once a check in the chain is false, every later check stays false.
				if (isMatch) {
					if (id.Items.Keys.Contains(key))
						return new Match(id, true);
					else
						return new Match(id, false);
				}

				return new Match(id, false);
			}

			/// <summary>
			/// Returns <code>True</code> if the current unique identifier contains a unique key and if the id in addition has the
			/// previous Match() call. Whenever the previous match was <code>False</code> this call will also return <code>False</code>.
			/// </summary>
			/// <param name="key">Key to search for.</param>
			/// <returns></returns>
			/// <param name="value">Value to search for.</param>
			public Match Has(string key, string value) {

				if (isMatch) {
					if (id.Items.Contains(key, value))
						return new Match(id, true);
					else
						return new Match(id, false);
				}

				return new Match(id, false);
			}

			/// <summary>
			/// Checks whether a unique key is in an identifier combined with all previous calls.
			/// </summary>
			/// <param name="uniqueKey"></param>
			/// <returns></returns>
			public Match HasUniqueKey(string uniqueKey) {
				if (isMatch) {
					if (id.UniqueIdentifiers.Contains(uniqueKey))
						return new Match(id, true);
					else
						return new Match(id, false);
				}

				return new Match(id, false);
			}

			/// <summary>
			/// Returns whether this match is true or false.
			/// </summary>
			/// <param name="m"></param>
			public static implicit operator bool(Match m) {
				// Lets a chain such as identifier.Has("Title").Has("Value") be used directly as a
				// condition.
				return m.isMatch;
			}
		}

		/// <summary>
		/// Allows to get a set of all key-value pairs in this <see cref="UniqueIdentifier"/> instance.
		/// </summary>
		/// <remarks>
		/// Note that only unique and non-unique identifiers are not considered in term of
		/// an <see cref="UniqueIdentifierEntries"/>. Equality is primarily defined over a
		/// <see cref="UniqueIdentifierEntries"/> instance, because this list is used to compare two
		/// unique identifiers.
		/// </remarks>
		public class UniqueIdentifierEntries : IEnumerable<KeyValuePair<string, string>>, IEquatable<UniqueIdentifierEntries>{

			private UniqueIdentifier id;
			private Predicate<string> keyCondition;

			/// <summary>
			/// The filter sees only keys, so all values of a key are included or excluded together.
			/// </summary>
			internal UniqueIdentifierEntries(UniqueIdentifier id, Predicate<string> keyCondition) {
				this.id = id;
				this.keyCondition = keyCondition;
			}

			/// <summary>
			/// Enumaretes though this set of entries.
			/// </summary>
			/// <returns>An enumerator for <see cref="KeyValuePair{string, string}"/>.</returns>
			public IEnumerator<KeyValuePair<string, string>> GetEnumerator() {
				foreach (var kvp in id) {
					if (keyCondition(kvp.Key)) {
						yield return kvp;
					}
				}
			}

			/// <summary>
			/// Enumartes though this set of entries.
			/// </summary>
			/// <returns>An enumerator for objects.</returns>
			IEnumerator IEnumerable.GetEnumerator() {
				return GetEnumerator();
			}

			/// <summary>
			/// Gets a string of the key-value pairs within this identifier entry instance.
			/// </summary>
			/// <returns>The current set of defined entries.</returns>
			public override string ToString() {
				StringBuilder sb = new StringBuilder();
				foreach(var kvp in this) {
					sb.Append(kvp.Key);
					sb.Append('=');
					sb.Append(kvp.Value);
					sb.AppendLine();
				}

				return sb.ToString();
			}

			/// <summary>
			/// Calculates a hash code for this list of key value entries.
			/// </summary>
			/// <remarks>
			/// The hashcode is different from a normal list hashcode: It sorts by the key so that equal lists in different orders
			/// will return the same hash code.
			/// </remarks>
			/// <returns>An integer hash code.</returns>
			public override int GetHashCode() {
				int hashCode = 13;
				// Sorting by key, then value, makes "a=1;b=2" and "b=2;a=1", or "a=1;a=2" and
				// "a=2;a=1", hash alike.
				foreach (var kvp in this.OrderBy(kvp => kvp.Key, StringComparer.Ordinal).ThenBy(kvp => kvp.Value, StringComparer.Ordinal)) {
					// unchecked lets the multiply wrap on overflow instead of throwing in a
					// checked build.
					hashCode = unchecked(hashCode * 31 + kvp.Key.GetHashCode());
					hashCode = unchecked(hashCode * 31 + kvp.Value.GetHashCode());
				}
				return hashCode;
			}

			/// <summary>
			/// Checks whether two entries are equal. 
			/// </summary>
			/// <remarks>
			/// This equality ignores unique and non-unique identifiers and only looks at the entries.
			/// </remarks>
			/// <param name="obj">Object to compare with.</param>
			/// <returns><code>true</code> if the two instances are equal.</returns>
			public override bool Equals(object obj) {
				return Equals(obj as UniqueIdentifierEntries);
			}

			/// <summary>
			/// Checks whether two entries are equal.
			/// </summary>
			/// <remarks>
			/// This equality ignores unique and non-unique identifiers and only looks at the entries.
			/// </remarks>
			/// <param name="other">Object to compare to.</param>
			/// <returns><code>true</code> if the two instances are equal.</returns>
			public bool Equals(UniqueIdentifierEntries other) {
				if (ReferenceEquals(other, null)) return false;

				// Each Count() enumerates the whole identifier again.
				int count = this.Count();
				if (count != other.Count()) return false;

				// With counts equal, every pair here must also appear in other; order is ignored,
				// so "a=1;b=2" equals "b=2;a=1".
				return this.Intersect(other).Count() == count;
			}

			/// <summary>
			/// Checks whether two entries are equal.
			/// </summary>
			/// <remarks>
			/// This equality ignores unique and non-unique identifiers and only looks at the entries.
			/// </remarks>
			/// <param name="e1">Entries to compare.</param>
			/// <param name="e2">Entries to compare.</param>
			/// <returns><code>true</code> if the two instances are equal.</returns>
			public static bool operator ==(UniqueIdentifierEntries e1, UniqueIdentifierEntries e2) {
				// Also covers both operands being null.
				if (ReferenceEquals(e1, e2))
					return true;

				// Only e1 can be null here; Equals handles a null e2.
				if (ReferenceEquals(e1, null))
					return false;

				return e1.Equals(e2);

			}

			/// <summary>
			/// Checks whether two entries are equal.
			/// </summary>
			/// <param name="e1">Entries to compare.</param>
			/// <param name="e2">Entries to compare.</param>
			/// <returns><code>True</code> if the two are not equal.</returns>
			public static bool operator !=(UniqueIdentifierEntries e1, UniqueIdentifierEntries e2) {
				return !(e1 == e2);
			}


		}
	}
}
