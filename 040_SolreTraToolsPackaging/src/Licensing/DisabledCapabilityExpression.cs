/*
 * Constant leaf expression that never consults the license source: it names no potential licenses,
 * matches as Unlicensed, and serializes as the bare word disabled.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents an expression that will always evaluate to "unlicensed".
	/// </summary>
	public class DisabledCapabilityExpression : LicenseExpression
	{
		/// <inheritdoc />
		public override HashSet<LicenseRequirement> PotentialLicenses => new HashSet<LicenseRequirement>();

		/// <inheritdoc />
		public override LicenseRequirementMatch Match(ILicenseSource licenseSource, bool shortCircuit)
		{
			// Query results stay empty because no requirement was checked; inside an And this
			// alone makes the combined result Unlicensed.
			return new LicenseRequirementMatch(LicenseState.Unlicensed, Enumerable.Empty<LicenseQueryResult>());
		}

		/// <inheritdoc />
		public override void SerializeLicense(Stream stream)
		{
			var serialized = Encoding.UTF8.GetBytes("disabled");

			stream.Write(serialized, 0, serialized.Length);
		}
	}
}
