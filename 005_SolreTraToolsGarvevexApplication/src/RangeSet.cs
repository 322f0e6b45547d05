namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>Represents a set of contiguous integer ranges and helps coalesce the ranges. Lower numbers are issued first.</summary>
	internal class RangeSet
	{
		/// <summary>Gets the ranges.</summary>
		private List<Range> Ranges { get; set; }

		/// <summary>Initializes a new instance of the <see cref="RangeSet" /> class.</summary>
		/// <param name="low">The low bound.</param>
		/// <param name="high">The high bound.</param>
		public RangeSet(int low = 0, int high = 4194302)
		{
			// The set begins as one inclusive range and stays sorted by low bound, with ranges
			// that do not overlap.
			this.Ranges = new List<Range>();
			this.Ranges.Add(new Range(low, high));
		}

		/// <summary>Gets the next available integer at or after the lower bound without removing it from the range.</summary>
		/// <param name="lowerBound">The lower bound to start checking after.</param>
		/// <returns>The next available integer without removing it from the range.</returns>
		public int PeekNext(int lowerBound)
		{
			if (this.Ranges.Count == 0)
			{
				throw new Exception("There are no more items in the range set.");
			}
			// A negative index is the complement of the first range above the bound, so that
			// range's low value is the next free number.
			var index = this.Find(lowerBound);
			if (index < 0)
			{
				if (~index >= this.Ranges.Count)
				{
					throw new Exception("The lower bound is past the end of the available values in the range set.");
				}

				return this.Ranges[~index].Low;
			}

			return lowerBound;
		}

		/// <summary>Takes the lowest available integer.</summary>
		/// <returns>The lowest available integer.</returns>
		public int TakeNext()
		{
			if (this.Ranges.Count == 0)
			{
				throw new Exception("There are no more items in the range set.");
			}
			// The first range always holds the lowest free number, because the list is kept
			// sorted.
			var n = this.Ranges.First().Low;
			this.Take(n);
			return n;
		}

		/// <summary>Gets the next available integer after the given number.</summary>
		/// <param name="lowerBound">The lower bound to take a value ahead of.</param>
		/// <returns>The next available integer after the given number.</returns>
		public int TakeNext(int lowerBound)
		{
			if (this.Ranges.Count == 0)
			{
				throw new Exception("There are no more items in the range set.");
			}
			var index = this.Find(lowerBound);
			if (index < 0)
			{
				if (~index >= this.Ranges.Count)
				{
					throw new Exception("The lower bound is passed the end of available values in the range set.");
				}

				var n = this.Ranges[~index].Low;
				this.Take(n);
				return n;
			}

			this.Take(lowerBound);
			return lowerBound;
		}

		/// <summary>Removes the given number from the range set.</summary>
		/// <param name="n">The number to remove.</param>
		/// <returns>Whether the number was removed.</returns>
		public bool Take(int n)
		{
			int index = this.Find(n);
			if (index < 0)
			{
				return false;
			}

			var range = this.Ranges[index];
			this.Ranges.RemoveAt(index);

			// Split replaces the range with zero, one or two pieces at the same index, so the list
			// stays sorted.
			Range[] splits = range.Split(n);
			this.Ranges.InsertRange(index, splits);

			return true;
		}

		/// <summary>Adds a number to the range set.</summary>
		/// <param name="n">The number to add.</param>
		/// <returns>Whether the number was added.</returns>
		public bool Release(int n)
		{
			int index = this.Find(n);
			if (index < 0)
			{
				// Turns the complement back into the index of the first range above n.
				index = ~index;
				if (index == 0)
				{
					if (this.Ranges.Count > 0 && n == this.Ranges[0].Low - 1)
					{
						this.Ranges[0] = new Range(n, this.Ranges[0].High);
					}
					else
					{
						this.Ranges.Insert(0, new Range(n, n));
					}
				}
				else if (index == this.Ranges.Count)
				{
					if (this.Ranges[this.Ranges.Count - 1].High + 1 == n)
					{
						this.Ranges[this.Ranges.Count - 1] = new Range(this.Ranges[this.Ranges.Count - 1].Low, n);
					}
					else
					{
						this.Ranges.Add(new Range(n, n));
					}
				}
				else
				{
					Range previousRange = this.Ranges[index - 1];
					Range containingRange = this.Ranges[index];

					// n fills the single gap between two ranges, so the two merge into one. For
					// example, <1,4> and <6,9> with n = 5 become <1,9>.
					if (previousRange.High + 1 == n && containingRange.Low - 1 == n)
					{
						this.Ranges[index] = new Range(previousRange.Low, containingRange.High);
						this.Ranges.RemoveAt(index - 1);
					}
					else if (previousRange.High + 1 == n)
					{
						this.Ranges[index - 1] = new Range(previousRange.Low, n);
					}
					else if (containingRange.Low - 1 == n)
					{
						this.Ranges[index] = new Range(n, containingRange.High);
					}
					else
					{
						this.Ranges.Insert(index, new Range(n, n));
					}
				}

				return true;
			}

			// The number is already free, so nothing changes.
			return false;
		}

		/// <summary>Determines whether an item can be taken out of the range set.</summary>
		/// <param name="n">The number in question.</param>
		/// <returns>Whether an item can be taken out of the range set.</returns>
		public bool CanTake(int n)
		{
			return this.Find(n) >= 0;
		}

		/// <summary>Determines whether an item can be added into the range set.</summary>
		/// <param name="n">The number in question.</param>
		/// <returns>Whether an item can be added into the range set.</returns>
		public bool CanRelease(int n)
		{
			return !this.CanTake(n);
		}

		/// <summary>Performs a binary search for the given number.</summary>
		/// <param name="n">The number to search for.</param>
		/// <returns>The index at which the given number can be found or if it can't, the binary complement of the index it can be inserted at.</returns>
		private int Find(int n)
		{
			var lowIndex = 0;
			var highIndex = this.Ranges.Count - 1;

			while (lowIndex <= highIndex)
			{
				// The indices are small list positions, so their sum cannot overflow.
				var midIndex = (lowIndex + highIndex) / 2;
				var compareResult = this.Ranges[midIndex].Compare(n);
				if (compareResult < 0)
				{
					highIndex = midIndex - 1;
				}
				else if (compareResult > 0)
				{
					lowIndex = midIndex + 1;
				}
				else
				{
					return midIndex;
				}
			}

			// Uses the same complement convention as List.BinarySearch, so the result is negative
			// exactly when no range holds n.
			return ~lowIndex;
		}

		/// <summary>Debugging information about the range set.</summary>
		/// <returns>A string that represents the range set.</returns>
		public override string ToString()
		{
			return string.Join(",", this.Ranges);
		}
	}
}
