using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents a base class for license expression that contain more than one other license expression as child conditions, such as <see cref="AndLicenseConditionExpression"/> and <see cref="OrLicenseConditionExpression"/>.
	/// </summary>
	public abstract class MultiLicenseConditionExpression : LicenseExpression
	{
		/// <summary>
		/// Gets the <see cref="LicenseExpression"/>s contained in this <see cref="MultiLicenseConditionExpression"/>.
		/// </summary>
		/// <value>
		/// The <see cref="LicenseExpression"/>s contained in this <see cref="MultiLicenseConditionExpression"/>.
		/// </value>
		public List<LicenseExpression> Expressions { get; }

		/// <inheritdoc />
		public override HashSet<LicenseRequirement> PotentialLicenses => new HashSet<LicenseRequirement>(Expressions.SelectMany(x => x.PotentialLicenses));

		/// <summary>
		/// Initializes a new instance of the <see cref="MultiLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The <see cref="LicenseExpression"/>s that make up this instance.</param>
		public MultiLicenseConditionExpression(IEnumerable<LicenseExpression> expressions)
		{
			// Child expressions are copied into a new list, so changes to the caller's sequence
			// after construction are not seen here.
			Expressions = new List<LicenseExpression>(expressions);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MultiLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The <see cref="LicenseExpression"/>s that make up this instance.</param>
		public MultiLicenseConditionExpression(params LicenseExpression[] expressions)
		{
			// This overload lets callers write new AndLicenseConditionExpression(a, b) without
			// building an array first.
			Expressions = new List<LicenseExpression>(expressions);
		}
	}
}
