using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents an license expression that require that at least one expression's conditions pass.
	/// </summary>
	public class OrLicenseConditionExpression : MultiLicenseConditionExpression
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="OrLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The expressions that make up this instance.</param>
		public OrLicenseConditionExpression(IEnumerable<LicenseExpression> expressions) : base(expressions)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="OrLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The expressions that make up this instance.</param>
		public OrLicenseConditionExpression(params LicenseExpression[] expressions) : base(expressions)
		{
		}

		/// <inheritdoc />
		public override LicenseRequirementMatch Match(ILicenseSource licenseSource, bool shortCircuit)
		{
			// If Expressions is empty the loop never runs and null is returned, so callers must
			// not assume a match object.
			LicenseRequirementMatch match = null;

			foreach (var expr in Expressions)
			{
				// The first child seeds the result, then each later child is combined with Or, so
				// the query results build up in child order.
				match = match == null ? expr.Match(licenseSource, shortCircuit) : LicenseRequirementMatch.Or(match, expr.Match(licenseSource, shortCircuit));

				// With shortCircuit set, the first Licensed result stops evaluation. For "a | b |
				// c" where a succeeds, b and c are never queried.
				if (shortCircuit && match.Result == LicenseState.Licensed)
				{
					return match;
				}
			}

			return match;
		}

		/// <inheritdoc />
		public override void SerializeLicense(Stream stream)
		{
			bool first = true;
			var conditionOp = new byte[] { (byte)' ', (byte)'|', (byte)' ' };

			foreach (var expr in Expressions)
			{
				if (first)
				{
					first = false;
				}
				else
				{
					stream.Write(conditionOp, 0, conditionOp.Length);
				}

				// Only single-requirement leaves are left bare; every other child, including '*'
				// and "disabled", is wrapped in parentheses.
				if (expr is LicenseRequirementExpression)
				{
					expr.SerializeLicense(stream);
				}
				else
				{
					stream.WriteByte((byte)'(');
					expr.SerializeLicense(stream);
					stream.WriteByte((byte)')');
				}
			}
		}

		/// <inheritdoc />
		public override string ToString()
		{
			var sb = new StringBuilder();
			bool first = true;

			foreach (var expr in Expressions)
			{
				if (first)
				{
					first = false;
				}
				else
				{
					sb.Append(" | ");
				}

				if (expr is LicenseRequirementExpression)
				{
					sb.Append(expr.ToString());
				}
				else
				{
					sb.Append('(');
					sb.Append(expr.ToString());
					sb.Append(')');
				}
			}

			return sb.ToString();
		}
	}
}
