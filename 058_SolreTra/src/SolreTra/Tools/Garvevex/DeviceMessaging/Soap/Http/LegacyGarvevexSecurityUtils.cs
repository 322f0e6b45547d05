using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
{
	internal static class LegacyGarvevexSecurityUtils
    {
        #region Constants and Variables
        private const string FfiSecret = @"FFI-SECRET-PLACEHOLDER";
		#endregion

		#region Methods
        /// <summary>
        /// Creates a UTF-8 encoded XML data blob for the login username and password
        /// </summary>
        /// <remarks>
        /// The credentials can exist without being encrypted first for RC2, so its a perfectly valid transformation.
        /// This is based on the old shipping code so do not assume the implementation to be perfect.
        /// </remarks>
		internal static byte[] CreateHashedCredentials(string userName, string password)
		{
			XElement credentialsEncoder = new XElement(GarvevexWebServices.LoginNamespace + "Credentials",
				new XElement(GarvevexWebServices.LoginNamespace + "UserName", userName),
				new XElement(GarvevexWebServices.LoginNamespace + "Password", LegacyPasswordHash(password))
				);

			return Encoding.UTF8.GetBytes(credentialsEncoder.ToString(SaveOptions.DisableFormatting));
		}
		
		/// <summary>
		/// Encrypts a data blob with RC2, optionally wrapping the RC2 key with a login service RSA public key.
		/// </summary>
		/// <remarks>
		/// The IV is going to be in different starting spots if this is RC2 encrypted for the IntraComputer or for the Client site (RSA).
		/// </remarks>
		internal static XElement EncryptToXml(byte[] data, RC2 rc2, string id, string publicKeyXml)
		{
			rc2.GenerateIV();

			using (ICryptoTransform encryptor = rc2.CreateEncryptor())
			{
				byte[] ciper = encryptor.TransformFinalBlock(data, 0, data.Length);
				EncryptedData eData = new EncryptedData();
				eData.Id = id;
				eData.CipherData = new CipherData(ciper);

				if (publicKeyXml != null)
				{
					using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
					{
						rsa.FromXmlString(publicKeyXml);

						byte[] encryptedKey = rsa.Encrypt(rc2.Key, RSAEncryptionPadding.Pkcs1);
						EncryptedKey eKey = new EncryptedKey();
						eKey.CipherData = new CipherData(encryptedKey);

						eData.KeyInfo = new KeyInfo();
						eData.KeyInfo.AddClause(new KeyInfoEncryptedKey(eKey));
					}
				}

				XmlElement eDataXml = eData.GetXml();

				//fix the EncryptedData XML to our particular servers are expecting
				eDataXml.SetAttribute("ID", eDataXml.GetAttribute("Id"));
				eDataXml.RemoveAttribute("Id");

				XmlElement initVector = eDataXml.OwnerDocument.CreateElement("InitVector", @"http://www.w3.org/2001/04/xmlenc#");
				initVector.InnerText = Convert.ToBase64String(rc2.IV);
				eDataXml.LastChild.PrependChild(initVector);

				return XElement.Parse(eDataXml.OuterXml);
			}
		}
		
		/// <summary>
		/// Sums the individual bytes of every character in the text.
		/// </summary>
		internal static long CustomCrc(string text)
		{
			long crc = 0;
			for (int i = 0; i < text.Length; i++)
			{
				int v = (int)text[i];
				crc += ((v & 0xFF000000L) >> 24) + ((v & 0xFF0000) >> 16) + ((v & 0xFF00) >> 8) + (v & 0xFF);
			}

			return crc;
		}

		/// <summary>
		/// Base64 encoded SHA1 hash of the UTF-8 encoded password.
		/// </summary>
        private static string LegacyPasswordHash(string password)
		{
            byte[] crf = Encoding.UTF8.GetBytes(password);
			
			using (SHA1 sha = SHA1.Create())
			{
				sha.TransformFinalBlock(crf, 0, crf.Length);
				byte[] crfHashed = sha.Hash;
				
				Array.Clear(crf, 0, crf.Length);
				string hashedEncoded = Convert.ToBase64String(crfHashed, 0, crfHashed.Length);
				Array.Clear(crfHashed, 0, crfHashed.Length);

                return hashedEncoded; 
			}
		}
		
		/// <summary>
		/// Builds the FFI string from the shared secret, a timestamp and a checksum.
		/// </summary>
		/// <param name="dt">Currently functional MI logs appear to want UTC time in their FFI process.</param>
		internal static string CalculateFfiString(DateTime dt, long crc)
		{
            return $"{FfiSecret}-{dt.ToString("yyyy.M.d H:m:s")}-{crc}";
        }
		#endregion
    }
}
