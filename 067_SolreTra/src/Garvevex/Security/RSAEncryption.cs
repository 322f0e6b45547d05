using System.Security.Cryptography;

namespace SolreTra.Garvevex.GarvevexSecurityLibrary.Cryptography.RSA
{
    /// <summary>RSA encryption for the legacy login.</summary>
    public static class RSAEncryption
    {
        /// <summary>Encrypts with the public key of KeyInfo (PKCS#1 v1.5 padding).</summary>
        public static byte[] EncryptLegacy(byte[] data)
        {
            using (var rsa = new RSACryptoServiceProvider())
            {
                rsa.FromXmlString(SolreTra.GarvevexIII.Security.KeyInfo.PublicKey);
                return rsa.Encrypt(data, false);
            }
        }
    }
}
