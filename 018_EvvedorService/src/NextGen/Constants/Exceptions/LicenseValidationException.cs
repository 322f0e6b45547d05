/*
 * Message-only exception type, and its message passes unchanged to the Exception base.
 */
namespace Evvedor.Service.NextGen.Constants.Exceptions
{
    [Serializable]
    public class LicenseValidationException : Exception
    {
        public LicenseValidationException( string message ) : base( message ) { }
    }
}
