namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents binary operations on two <see cref="LicenseState"/> objects, and the resulting valuation of those operations.
	/// </summary>
	internal static class LicenseMatchResultOperations
	{
		/// <summary>
		/// Performs a logical And operation between the given <see cref="LicenseState"/> objects.
		/// </summary>
		/// <param name="a">Left value.</param>
		/// <param name="b">Right value.</param>
		public static LicenseState And(LicenseState a, LicenseState b)
		{
			// Only two Licensed inputs give Licensed; NotPresent or any other state on either side
			// collapses to Unlicensed.
			if (a == LicenseState.Licensed && b == LicenseState.Licensed)
				return LicenseState.Licensed;
			else
				return LicenseState.Unlicensed;
		}

		/// <summary>
		/// Performs a logical Or operation between the given <see cref="LicenseState"/> objects.
		/// </summary>
		/// <param name="a">Left value.</param>
		/// <param name="b">Right value.</param>
		public static LicenseState Or(LicenseState a, LicenseState b)
		{
			// A single Licensed input is enough; otherwise the result is always Unlicensed, never
			// NotPresent.
			if (a == LicenseState.Licensed || b == LicenseState.Licensed)
				return LicenseState.Licensed;
			else
				return LicenseState.Unlicensed;
		}
	}
}
