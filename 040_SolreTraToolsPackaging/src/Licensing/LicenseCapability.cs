using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents a capability, and an expression representing the required licens status to access the capability.
	/// </summary>
	public class LicenseCapability
	{
		/// <summary>
		/// Gets the name of the capability.
		/// </summary>
		/// <value>
		/// The name of the capability.
		/// </value>
		public string Capability { get; }

		/// <summary>
		/// Gets the conditions expression representing the licensed state of the module's capability <see cref="Capability"/>.
		/// </summary>
		/// <value>
		/// The conditions expression representing the licensed state of the module's capability *Capability*.
		/// </value>
		public LicenseExpression Condition { get; }

		/// <summary>
		/// Gets the potential <see cref="LicenseRequirement"/>s that make up the <see cref="Condition"/>.
		/// </summary>
		/// <value>
		/// The potential <see cref="LicenseRequirement"/>s that make up the <see cref="Condition"/>.
		/// </value>
		public HashSet<LicenseRequirement> PotentialLicenses => Condition.PotentialLicenses;

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseCapability"/> class.
		/// </summary>
		/// <param name="capability">The name of the capability.</param>
		/// <param name="condition">The <see cref="LicenseExpression"/> representing the licensed state of the module's capability <paramref name="capability"/>.</param>
		public LicenseCapability(string capability, LicenseExpression condition)
		{
			Capability = capability;
			Condition = condition;
		}

		/// <summary>
		/// Serializes the capability back to an encoded license file format.
		/// </summary>
		/// <param name="stream">The stream to which to write the serialized license file.</param>
		public void SerializeLicense(Stream stream)
		{
			// Despite its name, this terminator is three bytes: a semicolon followed by carriage
			// return and line feed, so each capability ends on its own line.
			var crlf = new byte[] { (byte)';', 13, 10 };

			// The name is written as UTF-8 bytes, so a name with non-ASCII characters takes more
			// bytes than characters.
			var serializedCapability = Encoding.UTF8.GetBytes(Capability);

			stream.Write(serializedCapability, 0, serializedCapability.Length);

			stream.WriteByte((byte)'=');

			// The condition writes straight into the same stream, between the '=' and the
			// terminator, giving a line such as "name=cond;".
			Condition.SerializeLicense(stream);

			stream.Write(crlf, 0, crlf.Length);
		}

		/// <inheritdoc />
		public override string ToString()
		{
			var sb = new StringBuilder();

			sb.Append(Capability);
			sb.Append('=');
			// The string form ends each capability with ';' and no line break, unlike the
			// serialized file form.
			sb.Append(Condition.ToString());
			sb.Append(';');

			return sb.ToString();
		}
	}
}
