using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using SolreTra.Garvevex.DataAccess.IO;
using SolreTra.Garvevex.DataAccess.Resource;

namespace SolreTra.Garvevex.DataAccess.Package
{
    /// <summary>
    /// Verify the integrity of the package files 
    /// </summary>
    public class PackageValidator : IPackageValidator
    {
        #region Implementation of IPackageValidator

        /// <summary>
        /// Validate the package file content
        /// </summary>
        /// <param name="packageResource">provide access to the package resource files</param>
        /// <param name="packageInfo">crypto information </param>
        /// <returns>true if the package is valid, false otherwise</returns>
        public bool Validate(IResourceLoadStrategy packageResource, PackageInfo packageInfo)
        {
            return VerifyHash(packageResource, packageInfo.Sha256Hash);
        }

        #endregion
        
        #region Private Methods

        /// <summary>
        /// Verify whether the package hash is valid.
        /// </summary>
        /// <param name="packageResource">provide access to the package resource files</param>
        /// <param name="packageHash">hash value to compare to</param>
        /// <returns>true if the given hash is equals to the hash computed on the content files</returns>
        private  bool VerifyHash(IResourceLoadStrategy packageResource, string packageHash)
        {
            try
            {
                // The sorted, ordinal-keyed map fixes the order in which file contents are hashed,
                // so the result does not depend on the order GetAllResources returns names or on
                // the current culture.
                IDictionary<string, Stream> dictionary = new SortedDictionary<string, Stream>(StringComparer.Ordinal);
                IEnumerable<string> resources = packageResource.GetAllResources();
                Encoding encoding = Encoding.GetEncoding(HashEncodingCodePage);
                foreach (var resource in resources)
                {
                    // The lower-cased name is only used to recognise meta.xml; the map key keeps
                    // the original resource name.
                    string fileName = resource.ToLowerInvariant();
                    var stream = packageResource.GetStream(resource);
                    if (fileName.Equals("meta.xml"))
                    {
                        using (var streamReader = new StreamReader(stream, encoding))
                        {
                            string content = streamReader.ReadToEnd();
                            // Replace the hex value in <Hash>...</Hash> with a placeholder
                            content = Regex.Replace(content, @"<(Hash\s*)>([0-9a-fA-F]+)<", "<${1}>@HASH@<");
                            // Replace the value of the Sha256Hash attribute with a placeholder
                            content = Regex.Replace(content, @"Sha256Hash="".*?""", @"Sha256Hash=""@SHA256HASH@""");
                            // The rewritten text is encoded with the same code page it was read
                            // with, so apart from the placeholders the meta.xml bytes match what
                            // was read.
                            dictionary[resource] = new MemoryStream(encoding.GetBytes(content));
                        }
                    }
                    else
                    {
                        dictionary[resource] = stream;
                    }
                }
                string checksum = ComputeHash(dictionary.Values);
                // ComputeHash produces lowercase hex, so the expected value is lower-cased before
                // the ordinal comparison.
                if (!checksum.Equals(packageHash.ToLowerInvariant()))
                {
                    return false;
                }
            }
            catch (Exception) // Any exception means hash is not correct
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Computes hash of all given streams using salt.
        /// </summary>
        /// <param name="streams">input streams for hash calculation</param>
        /// <returns>hash</returns>
        private string ComputeHash(IEnumerable<Stream> streams)
        {
            SHA256 sha256 = SHA256.Create();

            // Add salt.
            char[] saltChars = new[] { 'S', 'A', 'L', 'T', '_', 'P', 'L', 'A', 'C', 'E', 'H', 'O', 'L', 'D', 'E', 'R' };
            byte[] saltBytes = Encoding.GetEncoding(HashEncodingCodePage).GetBytes(saltChars);
            MemoryStream saltStream = new MemoryStream(saltBytes);
            // The salt stream goes first, so the digest covers the salt bytes followed by each
            // file in key order.
            List<Stream> allStreams = new List<Stream>(streams.Count() + 1) { saltStream };
            allStreams.AddRange(streams);

            // Compute hash over whole salted stream.
            using (Stream multiStream = new MultiStream(allStreams))
            {
                byte[] hashBytes = sha256.ComputeHash(multiStream);

                // Wipe away salt.
                Array.Clear(saltChars, 0, saltChars.Length);
                // The arrays are cleared after hashing; clearing them earlier would change the
                // digest.
                Array.Clear(saltBytes, 0, saltBytes.Length);

                // Return hash as string.
                return ConvertByteArrayToHexString(hashBytes);
            }
        }

        /// <summary>
        /// Converts given byte array to hex string.
        /// </summary>
        /// <param name="bytes">array to be converted</param>
        /// <returns>converted content</returns>
        private static string ConvertByteArrayToHexString(byte[] bytes)
        {
            // Each byte becomes two hex digits, so a 32-byte SHA-256 digest gives a 64-character
            // string.
            var result = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
            {
                // The "x2" format pads with a leading zero and uses lowercase letters, for example
                // 0x0A becomes "0a".
                result.Append(b.ToString("x2"));
            }

            return result.ToString();
        }

        #endregion

        #region Private Constants

        /// <summary>
        /// Hash encoding (Windows-1252)
        /// </summary>
        private static readonly int HashEncodingCodePage = 1252;

        #endregion
    }
}
