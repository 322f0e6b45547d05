/*
 * Constant leaf expression that never consults the license source: it names no potential licenses,
 * always matches as Licensed, and serializes as a single asterisk.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents an expression that will always evaluate to "licensed".
	/// </summary>
	public class LicenseNotRequiredExpression : LicenseExpression
	{
		/// <inheritdoc />
		public override HashSet<LicenseRequirement> PotentialLicenses => new HashSet<LicenseRequirement>();

		/// <inheritdoc />
		public override LicenseRequirementMatch Match(ILicenseSource licenseSource, bool shortCircuit)
		{
			// No query results are recorded; inside an Or this alone makes the combined result
			// Licensed.
			return new LicenseRequirementMatch(LicenseState.Licensed, Enumerable.Empty<LicenseQueryResult>());
		}

		/// <inheritdoc />
		public override void SerializeLicense(Stream stream)
		{
			stream.WriteByte((byte)'*');
		}
	}
}
