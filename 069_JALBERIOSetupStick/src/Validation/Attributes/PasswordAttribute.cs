/*
 * Validation attribute for passwords built on PasswordExpression, which requires a first character
 * that is not whitespace.
 */
using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class PasswordAttribute : RegularExpressionAttribute
    {
        private static string expression = new PasswordExpression().Expression;
        /// <summary>
        /// Public text for an empty entry; RegularExpressionAttribute itself passes null and empty
        /// values as valid.
        /// </summary>
        public string requiredMessage = Resources.EnterPassword;

        public PasswordAttribute() : base(expression) { this.ErrorMessage = Resources.InvalidPasswordFormat; }
        public PasswordAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
