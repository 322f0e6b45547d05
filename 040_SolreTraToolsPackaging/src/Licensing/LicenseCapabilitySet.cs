using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SolreTra.Tools.Packaging.Licensing.LicenseFile;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents a collection of capabilities and associated derived license requirements.
	/// </summary>
	public class LicenseCapabilitySet
	{
		/// <summary>
		/// Gets the capabilities.
		/// </summary>
		/// <value>
		/// The capabilities.
		/// </value>
		public List<LicenseCapability> Capabilities { get; } = new List<LicenseCapability>();

		/// <summary>
		/// Gets a <see cref="HashSet{T}"/> of the potential licenses that might be required for this collection of capabilties.
		/// </summary>
		/// <value>
		/// A collection of the potential licenses that made up all of the capabilities.
		/// </value>
		public HashSet<LicenseRequirement> PotentialLicenses => new HashSet<LicenseRequirement>(Capabilities.SelectMany(x => x.Condition.PotentialLicenses));

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseCapabilitySet"/> class.
		/// </summary>
		/// <param name="capabilities">An <see cref="IEnumerable{T}"/> of <see cref="LicenseCapability"/>s that make up this capability set.</param>
		public LicenseCapabilitySet(IEnumerable<LicenseCapability> capabilities)
		{
			Capabilities.AddRange(capabilities);
		}

		/// <summary>
		/// Parses the specified source.
		/// </summary>
		/// <param name="source">The source.</param>
		public static LicenseCapabilitySet Parse(string source) => LicenseFileParser.Parse(source);

		/// <summary>
		/// Checks the license status of the specified capability.
		/// </summary>
		/// <param name="capabilityName">The name of the capability to check.</param>
		/// <param name="licenseSource">The <see cref="ILicenseSource"/> to use to check the licensing state of this capability.</param>
		/// <param name="shortCircuit">A value indicating whether or not the license expression series should short circuit 
		/// upon discovering a failed query result from the <paramref name="licenseSource"/>.</param>
		public LicenseRequirementMatch CheckCapability(string capabilityName, ILicenseSource licenseSource, bool shortCircuit)
		{
			// Only the first capability whose name matches exactly is evaluated; the comparison is
			// ordinal and case-sensitive, so a later duplicate name is never reached.
			foreach (LicenseCapability cap in Capabilities)
			{
				if (cap.Capability == capabilityName)
					return cap.Condition.Match(licenseSource, shortCircuit);
			}

			// An unknown capability name yields NotPresent rather than Unlicensed, with no query
			// results, which lets callers tell a missing entry from a failed check.
			return new LicenseRequirementMatch(LicenseState.NotPresent, Enumerable.Empty<LicenseQueryResult>());
		}

		/// <summary>
		/// Serializes the license capability set and writes it back to an encoded license file format.
		/// </summary>
		/// <param name="stream">The stream to which to write the serialized file.</param>
		public void SerializeLicense(Stream stream)
		{
			// Capabilities are written in list order, each one already terminated by its own
			// ";\r\n", so no separator is added here.
			foreach (var capability in Capabilities)
				capability.SerializeLicense(stream);
		}

		/// <inheritdoc />
		public override string ToString()
		{
			var sb = new StringBuilder();
			bool first = true;

			foreach (var c in Capabilities)
			{
				if (first)
				{
					first = false;
				}
				else
				{
					// Entries are separated by single spaces, so two capabilities give "a=x;
					// b=y;".
					sb.Append(' ');
				}

				sb.Append(c.ToString());
			}

			return sb.ToString();
		}
	}
}
