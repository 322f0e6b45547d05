/*
 * Exception type that forwards its single message argument to the base Exception.
 */
namespace Evvedor.Service.NextGen.Constants.Exceptions
{
    [Serializable]
    public class RegisterFeatureException : Exception
    {
        public RegisterFeatureException( string message ) : base( message ) { }
    }
}
