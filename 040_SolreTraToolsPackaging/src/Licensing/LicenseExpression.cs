using System.Collections.Generic;
using System.IO;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents an abstract license expression.
	/// </summary>
	public abstract class LicenseExpression
	{
		/// <summary>
		/// Gets a <see cref="HashSet{T}"/> of all <see cref="LicenseRequirement"/>s that, at a minimum, make up the conditions within this <see cref="LicenseExpression"/>.
		/// </summary>
		/// <value>
		/// The collection of <see cref="LicenseRequirement"/> in this <see cref="LicenseExpression"/>.
		/// </value>
		public abstract HashSet<LicenseRequirement> PotentialLicenses { get; }

		/// <summary>
		/// Checks the license state of this <see cref="LicenseExpression"/> using the provided <see cref="ILicenseSource"/> as a source for query results.
		/// </summary>
		/// <param name="licenseSource">An <see cref="ILicenseSource"/> to use to check the license state.</param>
		/// <param name="shortCircuit">A value indicating whether or not the check operation should short circuit upon discovering a failed query result.</param>
		public abstract LicenseRequirementMatch Match(ILicenseSource licenseSource, bool shortCircuit);

		/// <summary>
		/// Serializes this <see cref="LicenseExpression"/> back into encoded license file format.
		/// </summary>
		/// <param name="stream">The stream to which to write the serialized license expression.</param>
		public abstract void SerializeLicense(Stream stream);
	}
}
