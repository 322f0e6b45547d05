using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    /// <summary>
    /// Validates a string against the pattern from SqlServerInstanceExpression; as a
    /// RegularExpressionAttribute it accepts null and empty values, so pair it with Required when a
    /// value is mandatory.
    /// </summary>
    public class SqlServerInstanceAttribute : System.ComponentModel.DataAnnotations.RegularExpressionAttribute
    {
        /// <summary>
        /// Built once per type, because the base constructor needs the pattern before any instance
        /// field exists.
        /// </summary>
        static string expression = new SqlServerInstanceExpression().Expression;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerInstanceAttribute"/> class.
        /// </summary>
        public SqlServerInstanceAttribute() : base(expression)
        {
            ErrorMessage = Resources.InvalidSqlInstanceName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerInstanceAttribute"/> class.
        /// </summary>
        /// <param name="message">Error message displayed when the validation fails.</param>
        public SqlServerInstanceAttribute(string message) : base(expression)
        {
            ErrorMessage = message;
        }
    }
}
