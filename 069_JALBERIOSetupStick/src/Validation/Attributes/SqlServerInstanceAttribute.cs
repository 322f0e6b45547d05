/*
 * Validation attribute for SQL Server instance names built on SqlServerInstanceExpression, which
 * rejects any name that contains one of a fixed set of punctuation characters.
 */
using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class SqlServerInstanceAttribute : RegularExpressionAttribute
    {
        private static string expression = new SqlServerInstanceExpression().Expression;
        /// <summary>
        /// Public text for an empty entry, since the pattern check passes null and empty values as
        /// valid.
        /// </summary>
        public string requiredMessage = Resources.EnterInstanceName;

        public SqlServerInstanceAttribute() : base(expression) { this.ErrorMessage = Resources.InvalidSqlInstanceName; }
        public SqlServerInstanceAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
