/*
 * Pattern that accepts one or more characters, none of them from the listed punctuation set, such
 * as @, semicolons or quotes; ToString names it.
 */
namespace JALBERIO.Setup.Stick.Validation.RegularExpressions
{
    public class SqlServerInstanceExpression : IExpression
    {
        public string Expression
        {
            get
            {
                return "^[^`~!@#%\\^&\\*=\\+\\[\\]\\{\\}|;:'\"<>/\\?]+$";
            }
        }

        public override string ToString()
        {
            return "MSSQLServer Instance Name";
        }
    }
}
