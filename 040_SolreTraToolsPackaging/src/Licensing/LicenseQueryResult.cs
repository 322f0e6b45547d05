using System.Text;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents the result of a license query.
	/// </summary>
	public class LicenseQueryResult
	{
		/// <summary>
		/// Gets the license requirement the query was constructed to check.
		/// </summary>
		/// <value>
		/// The license.
		/// </value>
		public LicenseRequirement License { get; }

		/// <summary>
		/// Gets the result of the license query.
		/// </summary>
		/// <value>
		/// The status.
		/// </value>
		public LicenseQueryStatus Status { get; }

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseQueryResult"/> class.
		/// </summary>
		/// <param name="license">The license.</param>
		/// <param name="queryStatus">The status.</param>
		public LicenseQueryResult(LicenseRequirement license, LicenseQueryStatus queryStatus)
		{
			License = license;
			Status = queryStatus;
		}

		/// <inheritdoc />
		public override string ToString()
		{
			var sb = new StringBuilder();

			sb.Append(License.ToString());

			// Any status not listed adds no suffix, and the text is then only the license name.
			switch (Status)
			{
				case LicenseQueryStatus.Licensed:
					sb.Append(": Licensed");
					break;

				case LicenseQueryStatus.Expired:
					sb.Append(": Expired");
					break;

				case LicenseQueryStatus.NotPresent:
					sb.Append(": Not Present");
					break;

				case LicenseQueryStatus.ServiceUnavailable:
					sb.Append(": Service Unavailable");
					break;
			}

			return sb.ToString();
		}
	}
}
