/*
 * Validation attribute for user names built on UsernameExpression, which accepts any text whose
 * first character is not whitespace.
 */
using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class UsernameAttribute : RegularExpressionAttribute
    {
        private static string expression = new UsernameExpression().Expression;
        /// <summary>
        /// Public text for an empty entry, since the pattern check passes null and empty values as
        /// valid.
        /// </summary>
        public string requiredMessage = Resources.EnterUsername;

        public UsernameAttribute() : base(expression) { this.ErrorMessage = Resources.InvalidUsernameFormat; }
        public UsernameAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
