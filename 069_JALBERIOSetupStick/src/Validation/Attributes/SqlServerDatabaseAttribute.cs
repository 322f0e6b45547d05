using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class SqlServerDatabaseAttribute : RegularExpressionAttribute
    {
        /// <summary>
        /// Built from SqlServerInstanceExpression, so the database name is checked against the
        /// instance-name pattern, not SqlServerDatabaseExpression.
        /// </summary>
        private static string expression = new SqlServerInstanceExpression().Expression;
        public string requiredMessage = Resources.EnterDatabaseName;

        /// <summary>
        /// The allowed special characters are appended to the localized message.
        /// </summary>
        public SqlServerDatabaseAttribute() : base(expression) { this.ErrorMessage = Resources.InvalidDatabaseName + " (@, $, #, _)"; }
        public SqlServerDatabaseAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
