namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using System;
	using SolreTra.Tools.Useful.Extensions;

	/// <summary>Represents a set of numbers where each number in the range is contiguous until the high bound.</summary>
	internal class Range : IComparable<Range>
	{
		/// <summary>Initializes a new instance of the <see cref="Range" /> class.</summary>
		/// <param name="low">The low bound.</param>
		/// <param name="high">The high bound.</param>
		public Range(int low, int high)
		{
			// Low is never checked against high; callers must pass low <= high. Both bounds are
			// inclusive.
			this.High = high;
			this.Low = low;
		}

		/// <summary>Gets the range's high bound.</summary>
		public int High { get; private set; }

		/// <summary>Gets the range's low bound.</summary>
		public int Low { get; private set; }

		/// <summary>Returns whether the range contains the given number within its bounds.</summary>
		/// <param name="n">The number to test.</param>
		/// <returns>Whether the range contains the given number within its bounds.</returns>
		public bool Contains(int n)
		{
			return n >= Low && n <= High;
		}

		/// <summary>Splits the range around the given number, leaving the number out.</summary>
		/// <param name="n">The number to split on.</param>
		/// <returns>The ranges that remain on either side of the given number.</returns>
		public Range[] Split(int n)
		{
			if (Contains(n) == false)
			{
				throw new ArgumentOutOfRangeException("Parameter 'n' is not in the range.");
			}

			// A single-number range leaves nothing behind.
			if (n == Low && n == High)
			{
				return new Range[] { };
			}

			if (n == Low)
			{
				return new Range[] {new Range(n + 1, High)};
			}

			if (n == High)
			{
				return new Range[] {new Range(Low, High - 1)};
			}

			// For example, splitting <3,7> on 5 gives <3,4> and <6,7>.
			return new Range[] {new Range(Low, n - 1), new Range(n + 1, High)};
		}

		/// <summary>Returns whether the given number falls outside the range of, over, or under it.</summary>
		/// <param name="n">The number to test.</param>
		/// <returns>-1, if it falls under the range; 0, if it is within it; 1, if it falls over it.</returns>
		public int Compare(int n)
		{
			if (n < Low)
			{
				return -1;
			}
			if (n > High)
			{
				return 1;
			}
			return 0;
		}

		/// <summary>Compares this range to another range by their low bounds.</summary>
		/// <param name="other">The other range to test.</param>
		/// <returns>The sort order of the ranges.</returns>
		public int CompareTo(Range other)
		{
			// Orders ranges by low bound only; overlaps are not checked.
			return Low.CompareTo(other.Low);
		}

		/// <summary>Converts this range into a human readable string.</summary>
		/// <returns>A string that represents the range.</returns>
		public override string ToString()
		{
			return "<{0},{1}>".FormatInvariant(Low, High);
		}
	}
}
