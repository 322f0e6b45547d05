/*
 * Validation attribute that accepts 1 to 50 ASCII letters and digits through the
 * AlphaNumericExpression pattern. The error message is either the resource text or the one passed
 * in.
 */
using JALBERIO.Setup.Stick.Validation.RegularExpressions;
using System.ComponentModel.DataAnnotations;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.Validation.Attributes
{
    public class AlphaNumericAttribute : RegularExpressionAttribute
    {
        private static string expression = new AlphaNumericExpression().Expression;
        public AlphaNumericAttribute() : base(expression) { this.ErrorMessage = Resources.OnlyLettersAndNumbersAreAllowed; }
        public AlphaNumericAttribute(string message) : base(expression) { this.ErrorMessage = message; }
    }
}
