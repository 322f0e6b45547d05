/*
 * Makes random choices from a RandomSource: a yes/no draw against a probability, a pick of several
 * distinct positions from a list, and a pick of one option by cumulative probability thresholds
 * with a fallback value.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Useful.Stochastic
{
    /// <summary>
    /// Represents a helper class to make random decisions.
    /// </summary>
    public static class Decision
    {
        /// <summary>
        /// Returns true when the draw falls below p, so p = 0.25 gives true for any draw under
        /// 0.25. p is range-checked against 0 and 1 before drawing.
        /// </summary>
        public static bool Choose(RandomSource random, double p)
        {
            SolreTra.Tools.Useful.Exceptions.Ensure
                .ArgumentRange("p", p, Exceptions.RangeExceptionStyle.GreaterThanLessThan, "0", 0, true, Exceptions.RangeExceptionStyle.GreaterThanLessThan, "1", 1, true);

            return random.GetDouble() < p;
        }

        public static T[] ChooseWithEqualProbability<T>(RandomSource random, int numberOfItemsToChoose, params T[] options)
        {
            SolreTra.Tools.Useful.Exceptions.Ensure
                .ArgumentRange("numberOfItemsToChoose", numberOfItemsToChoose,
                    SolreTra.Tools.Useful.Exceptions.RangeExceptionStyle.GreaterThanLessThan, "0", 0, true,
                    SolreTra.Tools.Useful.Exceptions.RangeExceptionStyle.GreaterThanLessThan, "the number of options", options.Length, true);

            T[] chosen = new T[numberOfItemsToChoose];
            // Draws without replacement. Each chosen item is removed from candidates, so no
            // position is picked twice, but equal values in options can both appear. The result
            // keeps the order of the draws, and a count of 0 gives an empty array.
            List<T> candidates = new List<T>(options);
            int index;

            for (int i = 0; i < numberOfItemsToChoose; i++)
            {
                index = random.GetInt32(0, candidates.Count - 1);

                chosen[i] = candidates[index];
                candidates.RemoveAt(index);
            }

            return chosen;
        }

        public static T ChooseWithVariableProbability<T>(RandomSource random, T elseOption, params (T option, double probability)[] options)
        {
            var candidates = new List<(T, double)>();
            double accumulator = 0;

            foreach (var pair in options)
            {
                // Stores running totals, so (A, 0.2) and (B, 0.5) become thresholds 0.2 and 0.7. A
                // draw of 0.6 then returns B, and a draw of 0.8 falls through to elseOption.
                candidates.Add((pair.option, pair.probability + accumulator));
                accumulator += pair.probability;

                // The check runs after each addition, so a total of exactly 1 is rejected too.
                // Empty options always return elseOption.
                if (accumulator >= 1d)
                {
                    throw new ArgumentException("The probabilities in options must sum to less than 1.", "options");
                }
            }

            var r = random.GetDouble();

            foreach (var pair in candidates)
            {
                if (r < pair.Item2)
                {
                    return pair.Item1;
                }
            }

            return elseOption;
        }
    }
}
