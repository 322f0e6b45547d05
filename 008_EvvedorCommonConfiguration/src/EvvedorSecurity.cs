using System.Security.Cryptography;

namespace Evvedor.Common.Configuration
{
    /// <summary>
    /// Wraps machine-scoped DPAPI.
    /// </summary>
    public static class EvvedorSecurity
    {
        // Create byte array for additional entropy when using Protect method.
        // Placeholder: set the deployment's entropy bytes here.
        private static readonly byte[] AdditionalEntropy = new byte[] { 0, 0, 0, 0, 0 };

        /// <summary>
        /// LocalMachine scope means any account on this computer can unprotect the data, but no
        /// other computer can.
        /// </summary>
        public static byte[] Protect(byte[] data)
        {
            try
            {
                // Encrypt the data using DataProtectionScope.LocalMachine. The result can 
                // be decrypted only by the same computer. AdditionalEntropy is optional.
                return ProtectedData.Protect(data, AdditionalEntropy, DataProtectionScope.LocalMachine);
            }
            catch (CryptographicException)
            {
                // This returns null on failure, so callers must check for null before using the
                // result.
                return null;
            }
        }

        /// <summary>
        /// The entropy and scope must be identical to those used by Protect, or decryption fails
        /// and null is returned.
        /// </summary>
        public static byte[] Unprotect(byte[] data)
        {
            try
            {
                //Decrypt the data using DataProtectionScope.LocalMachine.
                return ProtectedData.Unprotect(data, AdditionalEntropy, DataProtectionScope.LocalMachine);
            }
            catch (CryptographicException)
            {
                return null;
            }
        }
    }
}
