/*
 * Pattern for database names of 2 to 50 characters drawn from letters, digits, @, #, $ and _;
 * ToString names it.
 */
namespace JALBERIO.Setup.Stick.Validation.RegularExpressions
{
    public class SqlServerDatabaseExpression : IExpression
    {
        public string Expression
        {
            get
            {
                return "^[0-9a-zA-Z@#\\$_]{2,50}$"; //no comment characters
            }
        }

        public override string ToString()
        {
            return "MSSQLServer Database Name";
        }
    }
}
