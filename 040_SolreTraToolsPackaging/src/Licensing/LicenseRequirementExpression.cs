using System.Collections.Generic;
using System.IO;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents an individual <see cref="LicenseRequirement"/>.
	/// </summary>
	public class LicenseRequirementExpression : LicenseExpression
	{
		/// <summary>
		/// Gets the <see cref="LicenseRequirement"/> this represents.
		/// </summary>
		/// <value>
		/// The <see cref="LicenseRequirement"/> represented by this expression.
		/// </value>
		public LicenseRequirement Requirement { get; }

		/// <inheritdoc />
		public override HashSet<LicenseRequirement> PotentialLicenses => new HashSet<LicenseRequirement>() { Requirement };

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseRequirementExpression"/> class.
		/// </summary>
		/// <param name="licenseRequirement">The <see cref="LicenseRequirement"/> represented by this expression.</param>
		public LicenseRequirementExpression(LicenseRequirement licenseRequirement)
		{
			Requirement = licenseRequirement;
		}

		/// <inheritdoc />
		public override LicenseRequirementMatch Match(ILicenseSource licenseSource, bool shortCircuit)
		{
			// This is the only place a license source is queried; each evaluation of this leaf
			// makes exactly one query.
			LicenseQueryStatus queryStatus = licenseSource.CheckLicense(Requirement);

			// Every status other than Licensed, including Expired, NotPresent and
			// ServiceUnavailable, maps to Unlicensed, but the raw status is kept in the query
			// result.
			if (queryStatus == LicenseQueryStatus.Licensed)
			{
				return new LicenseRequirementMatch(
					LicenseState.Licensed,
					new[] { new LicenseQueryResult(Requirement, queryStatus) });
			}
			else
			{
				return new LicenseRequirementMatch(
					LicenseState.Unlicensed,
					new[] { new LicenseQueryResult(Requirement, queryStatus) });
			}
		}

		/// <inheritdoc />
		public override void SerializeLicense(Stream stream)
		{
			Requirement.SerializeLicense(stream);
		}

		/// <inheritdoc />
		public override string ToString()
		{
			return Requirement.ToString();
		}
	}
}
