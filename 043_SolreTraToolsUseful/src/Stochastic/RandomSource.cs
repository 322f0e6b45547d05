namespace SolreTra.Tools.Useful.Stochastic
{
    using System;

    /// <summary>
    /// A source of random numbers for the stochastic helpers.
    /// </summary>
    public class RandomSource
    {
        private readonly Random random;

        public RandomSource()
        {
            this.random = new Random();
        }

        public RandomSource(int seed)
        {
            this.random = new Random(seed);
        }

        /// <summary>
        /// Gets a number in [0, 1).
        /// </summary>
        public double GetDouble() => this.random.NextDouble();

        /// <summary>
        /// Gets a number from <paramref name="minimum"/> to <paramref name="maximum"/>, both included.
        /// </summary>
        public int GetInt32(int minimum, int maximum) => this.random.Next(minimum, maximum + 1);
    }
}
