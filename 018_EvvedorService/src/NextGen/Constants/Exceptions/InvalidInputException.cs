/*
 * Exception type that carries only a message, passed straight to Exception.
 */
namespace Evvedor.Service.NextGen.Constants.Exceptions
{
    [Serializable]
    public class InvalidInputException : Exception
    {
        public InvalidInputException( string message )
            : base( message ){ }
    }
}
