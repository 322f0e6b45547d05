/*
 * Pattern for 1 to 50 ASCII letters and digits, with ToString giving a readable name for it.
 */
namespace JALBERIO.Setup.Stick.Validation.RegularExpressions
{
    public class AlphaNumericExpression : IExpression
    {
        public string Expression
        {
            get
            {
                return @"^[0-9a-zA-Z]{1,50}$";
            }
        }

        public override string ToString()
        {
            return "Letters and numbers only";
        }
    }
}
