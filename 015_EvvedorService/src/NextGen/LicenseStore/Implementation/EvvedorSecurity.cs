/*
 * Wraps Windows DPAPI at machine scope with fixed extra entropy. Both methods return null when the
 * cryptographic call fails and return the input unchanged where DPAPI is unsupported, so callers
 * must handle null results.
 */
using System.Security.Cryptography;

namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public static class EvvedorSecurity
{
    /// <summary>
    /// Protect and Unprotect must use the same value; if it changes, bytes protected earlier can no
    /// longer be unprotected.
    /// </summary>
    private static readonly byte[] AdditionalEntropy = { 0x00, 0x00, 0x00, 0x00, 0x00 };

    public static byte[] Protect(byte[] data)
    {
        try
        {
            return ProtectedData.Protect(data, AdditionalEntropy, DataProtectionScope.LocalMachine);
        }
        catch (CryptographicException)
        {
            // Null here means failure.
            return null;
        }
        catch (PlatformNotSupportedException)
        {
            // No DPAPI on this platform (.NET on Linux): the store is kept as it is.
            return data;
        }
    }

    public static byte[] Unprotect(byte[] data)
    {
        try
        {
            return ProtectedData.Unprotect(data, AdditionalEntropy, DataProtectionScope.LocalMachine);
        }
        catch (CryptographicException)
        {
            return null;
        }
        catch (PlatformNotSupportedException)
        {
            // This mirrors Protect, so bytes stored unprotected read back as they are.
            return data;
        }
    }
}
