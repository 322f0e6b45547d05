/*
 * Inclusive integer interval from Low to High that can say where a number lies relative to it and
 * can split around one of its members.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.DataStructures
{
    internal class Range : IComparable<Range>
    {
        public int High { get; private set; }
        public int Low { get; private set; }

        public Range(int low, int high)
        {
            High = high;
            Low = low;
        }

        public bool Contains(int n)
        {
            return n >= Low && n <= High;
        }

        /// <summary>
        /// Removes n and returns what is left: &lt;3,7&gt;.Split(5) gives &lt;3,4&gt; and
        /// &lt;6,7&gt;, Split(3) gives &lt;4,7&gt;, and &lt;5,5&gt;.Split(5) gives nothing.
        /// </summary>
        public Range[] Split(int n)
        {
            if (Contains(n) == false)
            {
                throw new ArgumentOutOfRangeException("Parameter 'n' is not in the range.");
            }

            if (n == Low && n == High)
            {
                return new Range[0];
            }

            if (n == Low)
            {
                return new[] {new Range(n + 1, High)};
            }

            if (n == High)
            {
                return new[] {new Range(Low, High - 1)};
            }

            return new[] {new Range(Low, n - 1), new Range(n + 1, High)};
        }

        /// <summary>
        /// Returns -1 when n lies below the range, 1 when above, and 0 when inside.
        /// </summary>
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

        /// <summary>
        /// Orders by Low only; High is ignored.
        /// </summary>
        public int CompareTo(Range other)
        {
            return Low.CompareTo(other.Low);
        }

        public override string ToString()
            => "<{0},{1}>".FormatInvariant(Low, High);
    }
}
