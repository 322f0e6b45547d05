using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SolreTra.Tools.Packaging.Licensing
{
	/// <summary>
	/// Represents a license expressions that require that all expressions' conditions pass.
	/// </summary>
	public class AndLicenseConditionExpression : MultiLicenseConditionExpression
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AndLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The expressions that make up this instance.</param>
		public AndLicenseConditionExpression(IEnumerable<LicenseExpression> expressions) : base(expressions)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AndLicenseConditionExpression"/> class.
		/// </summary>
		/// <param name="expressions">The expressions that make up this instance.</param>
		public AndLicenseConditionExpression(params LicenseExpression[] expressions) : base(expressions)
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
				// The first child seeds the result, then each later child is combined with And, so
				// the query results build up in child order.
				match = match == null ? expr.Match(licenseSource, shortCircuit) : LicenseRequirementMatch.And(match, expr.Match(licenseSource, shortCircuit));

				// With shortCircuit set, the first Unlicensed result stops evaluation. For "a & b
				// & c" where b fails, c is never queried.
				if (shortCircuit && match.Result == LicenseState.Unlicensed)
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
			var conditionOp = new byte[] { (byte)' ', (byte)'&', (byte)' ' };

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

				// Only single-requirement leaves are left bare; every other child is wrapped in
				// parentheses, so nested and/or groups keep their grouping when read back.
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
					sb.Append(" & ");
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
