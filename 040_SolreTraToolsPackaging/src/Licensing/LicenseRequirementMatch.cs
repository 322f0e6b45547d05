using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents the result of a match operation.
	/// </summary>
	public class LicenseRequirementMatch
	{
		/// <summary>
		/// Gets the result of the match.
		/// </summary>
		/// <value>
		/// The result of the match.
		/// </value>
		public LicenseState Result { get; set; }

		/// <summary>
		/// Query results accumulate in evaluation order, so a combined match lists the left
		/// operand's results before the right operand's.
		/// </summary>
		private List<LicenseQueryResult> queryResults = new List<LicenseQueryResult>();

		/// <summary>
		/// Gets the query results that were acquired to compute the <see cref="Result"/> property.
		/// </summary>
		/// <value>
		/// The collection of query results.
		/// </value>
		public IEnumerable<LicenseQueryResult> QueryResults => queryResults.Wrap();

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseRequirementMatch"/> class.
		/// </summary>
		/// <param name="result">The result of the match operation.</param>
		/// <param name="queryResults">The query results that were acquired to compute the <paramref name="result"/>.</param>
		public LicenseRequirementMatch(LicenseState result, IEnumerable<LicenseQueryResult> queryResults)
		{
			Result = result;
			// The results are copied into this instance's own list, so later changes to the passed
			// sequence do not alter this match.
			this.queryResults.AddRange(queryResults);
		}

		/// <summary>
		/// Performs a logical And operation between the given values.
		/// </summary>
		/// <param name="a">The left value.</param>
		/// <param name="b">The right value.</param>
		/// <returns>The resulting value.</returns>
		public static LicenseRequirementMatch And(LicenseRequirementMatch a, LicenseRequirementMatch b) => new LicenseRequirementMatch(LicenseMatchResultOperations.And(a.Result, b.Result), a.QueryResults.Append(b.QueryResults));

		/// <summary>
		/// Performs a logical Or operation between the given values.
		/// </summary>
		/// <param name="a">The left value.</param>
		/// <param name="b">The right value.</param>
		/// <returns>The resulting value.</returns>
		public static LicenseRequirementMatch Or(LicenseRequirementMatch a, LicenseRequirementMatch b) => new LicenseRequirementMatch(LicenseMatchResultOperations.Or(a.Result, b.Result), a.QueryResults.Append(b.QueryResults));
	}
}
