/*
 * Supplies a regular-expression pattern as a string.
 */
namespace JALBERIO.Setup.Stick.Validation.RegularExpressions
{
    public interface IExpression
    {
        string Expression { get; }
    }
}
