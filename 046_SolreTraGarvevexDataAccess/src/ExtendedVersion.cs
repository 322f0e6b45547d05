/*
 * Represents a version as an ordered list of integer parts and lets versions be parsed, formatted,
 * compared and tested for equality. Parse splits text into parts, and both constructors store an
 * int array that the indexer and the Major, Minor, Patch and Build properties read, giving 0 for
 * any index past the end. Comparison walks the parts pairwise and pads the shorter version with
 * zeros, so 1.2 and 1.2.0 compare as equal. The hash skips trailing zeros to match that. The
 * operators delegate to Equals and CompareTo.
 */
using System;
using System.Linq;
using System.Text;
using SolreTra.Garvevex.DataAccess.Util;

namespace SolreTra.Garvevex.DataAccess {
	public class ExtendedVersion : IComparable, IComparable<ExtendedVersion>, IEquatable<ExtendedVersion> {

		public const int MajorIndex = 0;
		public const int MinorIndex = 1;
		public const int PatchIndex = 2;
		public const int BuildIndex = 3;

		public static readonly ExtendedVersion Undefined = new ExtendedVersion();
		public static readonly ExtendedVersion Zero = new ExtendedVersion(0);

		private readonly int[] parts;

		private ExtendedVersion() { }

		public ExtendedVersion(params int[] parts) {
			if (parts == null) {
				throw new ArgumentNullException(nameof(parts));
			}

			this.parts = parts;
		}

		public ExtendedVersion(Version version) {
			if (version == null) {
				throw new ArgumentNullException(nameof(version));
			}

			// System.Version reports -1 for an unset Build or Revision, so those map to 0 and the
			// result always has four parts.
			this.parts = new int[] {

				version.Major,
				version.Minor,
				version.Build > 0 ? version.Build : 0,
				version.Revision > 0 ? version.Revision : 0
			};
		}

		public static bool TryParse(string version, out ExtendedVersion result) {
			return TryParse(version, int.MaxValue, out result);
		}

		/// <summary>
		/// Any exception from Parse, including bad numbers, becomes false with result left as
		/// Undefined.
		/// </summary>
		public static bool TryParse(string version, int partCount, out ExtendedVersion result) {
			result = Undefined;
			try {
				result = Parse(version, partCount);
				return true;
			} catch (Exception) { return false; }
		}

		public static ExtendedVersion Parse(string version) {
			return Parse(version, int.MaxValue);
		}

		public static ExtendedVersion Parse(string version, int partCount) {

			string trimmedString = version.Trim();
			if (string.IsNullOrEmpty(trimmedString)) {
				throw new FormatException("The version cannot be null or empty");
			}

			// Only the first partCount pieces are parsed, so any later pieces are ignored even if
			// they are not numbers. For example, "1.2.x" with partCount 2 gives [1, 2].
			string[] parts = trimmedString.Split(StringUtil.DotSeparator);
			int totalPartCount = parts.Length;
			int attemptPartCount = partCount;

			if (partCount > totalPartCount) {
				attemptPartCount = totalPartCount;
			}

			int[] result = new int[attemptPartCount];
			for (int i = 0; i < attemptPartCount; i++) {
				result[i] = int.Parse(parts[i]);
			}

			return new ExtendedVersion(result);
		}

		public int Major => this[MajorIndex];
		public int Minor => this[MinorIndex];
		public int Patch => this[PatchIndex];
		public int Build => this[BuildIndex];

		public int this[int index] {
			// A missing part reads as 0, so a two-part 3.4 has Patch and Build of 0.
			get { return PartCount <= index ? 0 : parts[index]; }
		}

		public int PartCount => parts.Length;

		public override int GetHashCode() {
			unchecked {
				int hash = 17;
				int count = this.PartCount;
				while (count > 0 && this[count - 1] == 0) {
					count--;
				}
				for (int i = 0; i < count; i++) {
					hash = hash * 23 + this[i].GetHashCode();
				}
				return hash;
			}
		}

		public override string ToString() {
			return ToString(new string[0]);
		}

		public string ToString(params string[] formats) {
			return ToString(PartCount, formats);
		}

		public string ToString(int partCount, params string[] formats) {
			var sb = new StringBuilder();

			// The output never has more parts than the version holds. For example, ToString(2) on
			// 1.2.3 gives "1.2", and ToString(5) still gives "1.2.3".
			int maxParts = Math.Min(partCount, PartCount);

			for (int i = 0; i < maxParts; i++) {
				// Each format string applies to the part at the same position, and parts without
				// one are written as plain decimals.
				string format = i < formats.Length ? formats[i] : "{0:d}";
				sb.Append(string.Format(format, this[i]));
				if (i < maxParts - 1) {
					sb.Append('.');
				}
			}

			return sb.ToString();
		}

		public Version ToVersion() {
			return new Version(Major, Minor, Patch, Build);
		}

		public override bool Equals(object obj) {
			var other = obj as ExtendedVersion;
			return other != null && Equals(other);
		}

		public bool Equals(ExtendedVersion other) {
			return CompareTo(other) == 0;
		}

		/// <summary>
		/// Only the first upperBound parts are compared. With upperBound 1, 2.1 and 2.5 are equal.
		/// </summary>
		public bool Equals(ExtendedVersion other, int upperBound) {
			return CompareTo(other, upperBound) == 0;
		}

		/// <summary>How many leading parts a comparison takes.</summary>
		public enum CompareOption {
			MajorOnly = 1,
		}

		public bool Equals(ExtendedVersion other, CompareOption option) {
			return Equals(other, (int)option);
		}

		public int CompareTo(object obj) {

			// A null sorts before every version.
			if (obj == null) {
				return 1;
			}

			var other = obj as ExtendedVersion;
			if (other == null) {
				throw new ArgumentException("Only instances of ExVersion can be compared", nameof(obj));
			}

			return CompareTo(other);
		}

		public int CompareTo(ExtendedVersion other) {
			if (other == null) {
				return 1;
			}
			// The bound is the longer of the two lengths, so no part of either version is skipped.
			return this.CompareTo(other, Math.Max(PartCount, other.PartCount));
		}

		public int CompareTo(ExtendedVersion other, int upperBound) {

			if (other == null) {
				return 1;
			}

			var result = 0;

			for (var i = 0; i < upperBound; i++) {
				int l = i < PartCount ? this[i] : 0;
				int r = i < other.PartCount ? other[i] : 0;
				// The result is the difference of the first unequal parts, not just -1 or 1.
				// Comparing 1.5 to 1.2 gives 3.
				int diff = l - r;
				if (diff != 0) {
					result = diff;
					break;
				}
			}

			return result;
		}

		public static bool operator ==(ExtendedVersion v1, ExtendedVersion v2) {
			// This check avoids calling Equals on a null left operand. Two nulls are equal.
			if (ReferenceEquals(v1, null)) {
				return ReferenceEquals(v2, null);
			}
			return v1.Equals(v2);
		}

		public static bool operator !=(ExtendedVersion v1, ExtendedVersion v2) {
			return !(v1 == v2);
		}

		public static bool operator <(ExtendedVersion v1, ExtendedVersion v2) {

			if (v1 == null) {
				throw new ArgumentNullException(nameof(v1));
			}

			return v1.CompareTo(v2) < 0;
		}

		public static bool operator <=(ExtendedVersion v1, ExtendedVersion v2) {

			if (v1 == null) {
				throw new ArgumentNullException(nameof(v1));
			}

			return v1.CompareTo(v2) <= 0;
		}

		public static bool operator >(ExtendedVersion v1, ExtendedVersion v2) {

			if (v1 == null) {
				throw new ArgumentNullException(nameof(v1));
			}

			// Swapping the operands lets the < operator do the comparison.
			return v2 < v1;
		}

		public static bool operator >=(ExtendedVersion v1, ExtendedVersion v2) {

			if (v1 == null) {
				throw new ArgumentNullException(nameof(v1));
			}

			return v2 <= v1;
		}
	}

}
