// Stand-in for SolreTra.Garvevex.GarvevexSecurityLibrary.PasswordStorage (outside library, not in
// the repo). The setup's FIPS lock check asks whether a stored user password can be turned back
// into plain text; a password that cannot (a one-way digest) locks its user once only
// FIPS-compliant encryption is allowed.
using System;
using System.Text;

namespace SolreTra.Garvevex.GarvevexSecurityLibrary.PasswordStorage
{
    public static class PasswordStorage
    {
        /// <summary>
        /// Stored-password records: a reversible record is Base64 of the UTF-8 password text; any
        /// other value (a digest, not Base64, not text) cannot be recovered.
        /// </summary>
        public static class SIPS
        {
            public static bool IsPlainTextPasswordRetrievable(string storedPassword)
            {
                if (string.IsNullOrEmpty(storedPassword))
                    return false;
                byte[] bytes;
                try
                {
                    bytes = Convert.FromBase64String(storedPassword);
                }
                catch (FormatException)
                {
                    return false;
                }
                try
                {
                    var text = new UTF8Encoding(false, true).GetString(bytes);
                    foreach (var c in text)
                        if (char.IsControl(c))
                            return false;
                    return text.Length > 0;
                }
                catch (ArgumentException)
                {
                    return false;
                }
            }
        }
    }
}
