/*
 * Pattern that accepts any text of at least one character whose first character is not whitespace;
 * ToString names it.
 */
namespace JALBERIO.Setup.Stick.Validation.RegularExpressions
{
    public class PasswordExpression : IExpression
    {
        public string Expression
        {
            get
            {
                return
                    @"^[\S]{1}[\s\S]*$";
            }
        }

        public override string ToString()
        {
            return "Login Password";
        }
    }
}
