using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Useful.DataStructures
{
    /// <summary>
    /// A data structure that represents a set of ordered consecutive integers.
    /// </summary>
    public class RangeSet
    {
        /// <summary>
        /// Ranges stay sorted by value, never overlap and never touch, so each Range covers a
        /// maximal run of free integers and binary search over them is valid.
        /// </summary>
        private List<Range> Ranges { get; set; }

        /// <summary>
        /// Constructs a RangeSet.
        /// </summary>
        /// <param name="low">
        /// The value of the smallest element in the set.
        /// </param>
        /// <param name="high">
        /// The value of the largest element in the set.
        /// </param>
        public RangeSet(int low = 0, int high = Int32.MaxValue)
        {
            this.Ranges = new List<Range>();
            // The set starts as one range covering low..high inclusive; with the defaults that is
            // every non-negative int.
            this.Ranges.Add(new Range(low, high));
        }

        /// <summary>
        /// Returns the next available element from the range set.
        /// </summary>
        /// <returns>
        /// The next available element from the set.
        /// </returns>
        public int PeekNext()
        {
            if (this.Ranges.Count == 0)
            {
                throw new Exception("There are no more items in the range set.");
            }

            // The first range always holds the smallest free value, so its Low is the next
            // element.
            return this.Ranges.First().Low;
        }

        /// <summary>
        /// Returns the next available element from the range set and removes it.
        /// </summary>
        /// <returns>
        /// The next available element from the set.
        /// </returns>
        public int TakeNext()
        {
            if (this.Ranges.Count == 0)
            {
                throw new Exception("There are no more items in the range set.");
            }

            int n = this.Ranges.First().Low;
            this.Take(n);
            return n;
        }

        /// <summary>
        /// Returns the next available element from the range set that is greater than or equal to the lower bound.
        /// </summary>
        /// <param name="lowerBound">
        /// The requested minimum value of the next element.
        /// </param>
        /// <returns>
        /// The next available element from the set.
        /// </returns>
        public int TakeNext(int lowerBound)
        {
            if (this.Ranges.Count == 0)
            {
                throw new Exception("There are no more items in the range set.");
            }

            // Find returns the index of the range holding lowerBound, or the bitwise complement of
            // the index where it would be inserted.
            int index = this.Find(lowerBound);

            if (index < 0)
            {
                // A negative result means lowerBound is free of no range; the range at the
                // insertion point is the first one lying entirely above it.
                index = ~index;

                if (index >= this.Ranges.Count)
                {
                    throw new Exception("The lower bound is passed the end of available values in the range set.");
                }


                // For example, with ranges 0-4 and 10-20 and a lower bound of 6, the insertion
                // point is 1 and 10 is taken.
                int n = this.Ranges[index].Low;
                this.Take(n);
                return n;
            }

            // lowerBound lies inside a range, so it is itself the smallest free value at or above
            // the bound.
            this.Take(lowerBound);
            return lowerBound;
        }

        /// <summary>
        /// Removes a number from the set if present.
        /// </summary>
        /// <param name="n">The number of remove from the range set.</param>
        /// <returns>Whether the number was present in the range set and removed.</returns>
        public bool Take(int n)
        {
            int index = this.Find(n);

            if (index < 0)
            {
                return false;
            }

            // The containing range is replaced by whatever Split leaves after removing n, inserted
            // at the same index so the list stays sorted.
            Range r = this.Ranges[index];
            this.Ranges.RemoveAt(index);
            Range[] newRanges = r.Split(n);
            this.Ranges.InsertRange(index, newRanges);
            return true;
        }

        /// <summary>
        /// Adds a number to the set if not present. Inserts the number, and joins consecutive values if possible to preserve a minimal list of ranges.
        /// </summary>
        /// <param name="n">The number to add to the range set.</param>
        /// <returns>Whether the number was not present in the range set and added.</returns>
        public bool Release(int n)
        {
            int index = this.Find(n);

            if (index < 0)
            {
                // n is free of every range; index is where a new single-value range would go.
                index = ~index;
                if (index == 0)
                {
                    // If n sits just below the first range, widen that range instead of adding
                    // one, so no two ranges ever touch.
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
                    // index equals Count only when the list is non-empty here, because an empty
                    // list gives index 0 and takes the branch above.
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
                    Range lower = this.Ranges[index - 1];
                    Range higher = this.Ranges[index];

                    // n fills the single gap between two ranges, e.g. 0-4 and 6-9 with n = 5
                    // become 0-9.
                    if (lower.High + 1 == n && higher.Low - 1 == n)
                    {
                        // join them together
                        this.Ranges[index] = new Range(lower.Low, higher.High);
                        // The merged range was written at index first, so removing index - 1 drops
                        // the old lower range and leaves one entry.
                        this.Ranges.RemoveAt(index - 1);
                    }
                    else if (lower.High + 1 == n)
                    {
                        this.Ranges[index - 1] = new Range(lower.Low, n);
                    }
                    else if (higher.Low - 1 == n)
                    {
                        this.Ranges[index] = new Range(n, higher.High);
                    }
                    else
                    {
                        this.Ranges.Insert(index, new Range(n, n));
                    }
                }
                return true;
            }
            // n was already in a range, so the set is unchanged.
            return false;
        }

        /// <summary>
        /// Determines if a number can be taken from the range set.
        /// </summary>
        /// <param name="n">The number passed for consideration to take.</param>
        /// <returns>Whether the range set contains the number.</returns>
        public bool CanTake(int n)
        {
            return this.Find(n) >= 0;
        }

        /// <summary>
        /// Determines if a number can be released and added back to the range set.
        /// </summary>
        /// <param name="n">The number passed for consideration to release.</param>
        /// <returns>Whether the range set does not contain the number.</returns>
        public bool CanRelease(int n)
        {
            return !this.CanTake(n);
        }

        // Use a binary search to locate the appropriate index for n.
        private int Find(int n)
        {
            int left = 0;
            // The search interval is inclusive on both ends; an empty list skips the loop and
            // returns ~0.
            int right = this.Ranges.Count - 1;

            while (left <= right)
            {
                // left and right are list indices, at most Count - 1, so the sum cannot overflow.
                int mid = (left + right) / 2;
                // A negative result means n lies below this range and a positive one that it lies
                // above.
                int comp = this.Ranges[mid].Compare(n);

                if (comp < 0)
                {
                    right = mid - 1;
                }
                else if (comp > 0)
                {
                    left = mid + 1;
                }
                else
                {
                    return mid;
                }
            }
            // The complement is always negative, including for insertion point 0, so callers can
            // tell a miss from a hit at index 0.
            return ~left;
        }


        /// <summary>
        /// Represents a text translation of the object.
        /// </summary>
        public override string ToString()
        {
            return  String.Join(",", (object[])this.Ranges.ToArray());
        }
    }
}
