/*
 * Decrypts configuration values in place. The extension walks every section of a configuration
 * tree depth first. Each value that starts with the given prefix is unprotected, AES-decrypted
 * with the supplied key and written back over the original. The AES step takes its IV from the
 * first block of the input. The key comes from a named value under a local-machine registry path,
 * and reading it throws if the subkey or the value is absent.
 */
using Microsoft.Win32;
using System.Text;
using System.Security.Cryptography;
using Microsoft.Extensions.Configuration;
using Evvedor.Service.NextGen.LicenseStore.Implementation;
using System.Globalization;

namespace Evvedor.Service.NextGen.Api
{
    public static class ConfigurationRootExtensions
    {
        /// <summary>
        /// Mutates root in place and returns the same instance, so the result can be reassigned or
        /// chained.
        /// </summary>
        public static IConfigurationRoot Decrypt(this IConfigurationRoot root, string keyBase64, string cipherPrefix)
        {
            Recurse(root);

            return root;

            void Recurse(IConfiguration parent)
            {
                var children = parent.GetChildren();
                foreach (var child in children)
                {
                    if (child.Value?.StartsWith(cipherPrefix) ?? false)
                    {
                        var bytes = EvvedorSecurity.Unprotect(Convert.FromBase64String(cipherPrefix.ToString()));
                        if ( bytes != null)
                        {
                            parent[child.Key] = EncryptionHelper.Decrypt(bytes, Convert.FromBase64String(keyBase64));
                        }
                        else
                        {
                            throw new ArgumentNullException("SM encrypt data not Unprotect.");
                        }
                    }

                    // Recursing after the replacement also visits nested sections, so prefixed
                    // values at any depth are handled.
                    Recurse(child);
                }
            }
        }
    }

    public static class EncryptionHelper
    {
        private const string KeyName = "NextGenAppSettingsKey";
        private static readonly string AesKeyRegistryPath32 = @"SOFTWARE\Northwind Systems\SAM";


        public static string Decrypt(byte[] ciphertext, byte[] keyBase64)
        {
            byte[] fullStream = ciphertext;
            using (Aes aes = Aes.Create())
            {
                // BlockSize is in bits, and shifting right by 3 divides by 8, so AES's 128-bit
                // block gives 16. For a 48-byte input, the first 16 bytes become the IV and the
                // remaining 32 are decrypted.
                int nBytes = aes.BlockSize >> 3;
                aes.IV = fullStream.Take(nBytes).ToArray();
                aes.Key = keyBase64;
                using (var crypto = aes.CreateDecryptor())
                {
                    var bytes = fullStream.Skip(nBytes).ToArray();

                    var plain = crypto.TransformFinalBlock(bytes, 0, bytes.Length);
                    return Encoding.UTF8.GetString(plain);
                }
            }
        }

        public static string ReadSMKeyfromRegistry()
        {
            string key = ReadRegKey(AesKeyRegistryPath32, KeyName);
            if (!key.Equals(string.Empty))
            {
                return key;
            }
            throw new KeyNotFoundException("Registry key for Software Installation was not found");
        }

        private static String ReadRegKey(String key, String KeyToRead)
        {
            RegistryKey ?reg = Registry.LocalMachine.OpenSubKey(key);
            if (reg == null)
            {
                throw new ArgumentNullException("SM registry entry was not found in this system");
            }

            try
            {
                // Convert.ToString gives an empty string for a missing value, and
                // ReadSMKeyfromRegistry turns that into a KeyNotFoundException.
                return Convert.ToString(reg.GetValue(KeyToRead), CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
