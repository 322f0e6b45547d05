using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    /// <summary>
    /// Validates a username against the pattern from UsernameExpression; null and empty values
    /// pass, so required-ness must be enforced separately.
    /// </summary>
    public class UsernameAttribute : System.ComponentModel.DataAnnotations.RegularExpressionAttribute
    {
        /// <summary>
        /// Static so it can be handed to the base constructor; one expression object serves every
        /// instance.
        /// </summary>
        static string expression = new UsernameExpression().Expression;
        /// <summary>
        /// Only a message for a separate required check; this attribute never reads it itself.
        /// </summary>
        public string requiredMessage = Resources.EnterUsername;

        /// <summary>
        /// Initializes a new instance of the <see cref="UsernameAttribute"/> class.
        /// </summary>
        public UsernameAttribute() : base(expression)
        {
            ErrorMessage = Resources.InvalidUsernameFormat;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UsernameAttribute"/> class.
        /// </summary>
        /// <param name="message">Error message displayed when the validation fails.</param>
        public UsernameAttribute(string message) : base(expression)
        {
            ErrorMessage = message;
        }
    }
}
