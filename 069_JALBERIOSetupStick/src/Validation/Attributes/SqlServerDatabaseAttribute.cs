/*
 * Validation attribute for database names built on SqlServerDatabaseExpression, which allows 2 to
 * 50 letters, digits, @, #, $ or _.
 */
using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class SqlServerDatabaseAttribute : RegularExpressionAttribute
    {
        /// <summary>
        /// Built from SqlServerDatabaseExpression, so the database name is checked against the
        /// database-name pattern.
        /// </summary>
        private static string expression = new SqlServerDatabaseExpression().Expression;
        /// <summary>
        /// Public text for an empty entry, since the pattern check passes null and empty values as
        /// valid.
        /// </summary>
        public string requiredMessage = Resources.EnterDatabaseName;

        /// <summary>
        /// The default message lists the symbols the pattern allows besides letters and digits.
        /// </summary>
        public SqlServerDatabaseAttribute() : base(expression) { this.ErrorMessage = Resources.InvalidDatabaseName + " (@, $, #, _)"; }
        public SqlServerDatabaseAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
