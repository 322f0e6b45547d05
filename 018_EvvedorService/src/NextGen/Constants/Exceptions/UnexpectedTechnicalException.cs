/*
 * Builds an exception from another's Message text only, leaving InnerException and the original
 * stack trace unset.
 */
namespace Evvedor.Service.NextGen.Constants.Exceptions
{
    [Serializable]
    public class UnexpectedTechnicalException : Exception
    {
        public UnexpectedTechnicalException( Exception exception ) : base( exception.Message )
        {
        }
    }
}
