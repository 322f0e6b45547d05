using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Builds the login credentials and the parts of the FFI header of the SOAP requests.
    /// </summary>
    public static class SecurityUtils
    {
        private const string LoginNamespace = "http://solretra.com/GarvevexIII/WebServices/Security/LoginService/";

        /// <summary>The password hash the legacy login expects: base64 of the SHA-1 of its UTF-8 bytes.</summary>
        public static string HashString(string text)
        {
            using (SHA1 sha = SHA1.Create())
            {
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(text)));
            }
        }

        /// <summary>
        /// The Credentials element (UserName, Password). With the login service's RSA public key
        /// (an RSAKeyValue) it comes encrypted as an EncryptedData "IntraSite": RC2 with a new key
        /// that is itself RSA-encrypted with the public key; any other key text gives it in clear,
        /// for a login over a secure connection.
        /// </summary>
        /// <summary>The login credentials of an intra-computer login: as ConstructSiteLogInXmlHeader.</summary>
        public static XmlNode ConstructLogInXmlHeader(string publicKeyXml, string userName, string password)
        {
            return ConstructSiteLogInXmlHeader(publicKeyXml, userName, password);
        }

        /// <summary>The intra-computer password is made from the product's hidden secret, so it cannot be made here.</summary>
        public static string GenerateNewIntraPassword(DateTime localTimeOnHost)
        {
            throw new NotSupportedException("The intra-computer login needs the product's hidden secret.");
        }

        public static XmlNode ConstructSiteLogInXmlHeader(string publicKeyXml, string userName, string password)
        {
            var doc = new XmlDocument();
            XmlElement credentials = doc.CreateElement("Credentials", LoginNamespace);
            credentials.AppendChild(doc.CreateElement("UserName", LoginNamespace)).InnerText = userName;
            credentials.AppendChild(doc.CreateElement("Password", LoginNamespace)).InnerText = password;
            doc.AppendChild(credentials);
            if (publicKeyXml == null || !publicKeyXml.Contains("<RSAKeyValue"))
            {
                return credentials;
            }

            using (RC2 rc2 = RC2.Create())
            using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
            {
                rc2.KeySize = 128;
                rc2.GenerateKey();
                rc2.GenerateIV();
                rsa.FromXmlString(publicKeyXml);
                byte[] data = Encoding.UTF8.GetBytes(credentials.OuterXml);
                var encrypted = new EncryptedData { Id = "IntraSite" };
                using (ICryptoTransform encryptor = rc2.CreateEncryptor())
                {
                    encrypted.CipherData = new CipherData(encryptor.TransformFinalBlock(data, 0, data.Length));
                }
                var key = new System.Security.Cryptography.Xml.EncryptedKey { CipherData = new CipherData(rsa.Encrypt(rc2.Key, false)) };
                encrypted.KeyInfo = new System.Security.Cryptography.Xml.KeyInfo();
                encrypted.KeyInfo.AddClause(new KeyInfoEncryptedKey(key));
                XmlElement xml = encrypted.GetXml();
                xml.SetAttribute("ID", xml.GetAttribute("Id"));
                xml.RemoveAttribute("Id");
                XmlElement initVector = xml.OwnerDocument.CreateElement("InitVector", EncryptedXml.XmlEncNamespaceUrl);
                initVector.InnerText = Convert.ToBase64String(rc2.IV);
                xml.LastChild.PrependChild(initVector);
                return xml;
            }
        }

        /// <summary>
        /// The checksum of the SOAP body that goes into the FFI header: the sum of the bytes of
        /// every character of the Body element's XML.
        /// </summary>
        public static long GetCRCForBody(Stream message)
        {
            string text = StringUtils.ConvertToString(ref message);
            Match body = Regex.Match(text, @"<(\w+:)?Body[\s>].*</(\w+:)?Body\s*>", RegexOptions.Singleline);
            long crc = 0;
            foreach (char c in body.Success ? body.Value : string.Empty)
            {
                crc += ((c & 0xFF00) >> 8) + (c & 0xFF);
            }
            return crc;
        }

        /// <summary>
        /// The FFI header is made from a secret that the code hides; it is not in the repo, so no
        /// header is made and the request goes without one.
        /// </summary>
        public static XmlNode ConstructFFIXmlHeader(DateTime time, long crc)
        {
            return null;
        }
    }

    /// <summary>Text helpers for the SOAP message streams.</summary>
    public static class StringUtils
    {
        /// <summary>The whole stream as UTF-8 text, read from its start.</summary>
        public static string ConvertToString(ref Stream stream)
        {
            if (stream.CanSeek)
            {
                stream.Position = 0;
            }
            var reader = new StreamReader(stream, Encoding.UTF8, true, 1024);
            string text = reader.ReadToEnd();
            if (stream.CanSeek)
            {
                stream.Position = 0;
            }
            return text;
        }

        public static Stream ConvertToStream(ref string text)
        {
            return new MemoryStream(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// Where the element of this local name (with any prefix) sits in the text: the index of
        /// the '&lt;' of its start tag, the index just after that tag, the index of the last
        /// character before its end tag, and the index of the '&gt;' of its end tag; -1 for what is
        /// not found.
        /// </summary>
        public static int[] GetXmlElementMarkerPositions(ref string text, string localName)
        {
            var markers = new[] { -1, -1, -1, -1 };
            Match open = Regex.Match(text, @"<(\w+:)?" + Regex.Escape(localName) + @"(\s[^>]*)?>");
            if (!open.Success || open.Value.EndsWith("/>"))
            {
                return markers;
            }

            markers[0] = open.Index;
            markers[1] = open.Index + open.Length;
            Match close = new Regex(@"</(\w+:)?" + Regex.Escape(localName) + @"\s*>").Match(text, markers[1]);
            if (close.Success)
            {
                markers[2] = close.Index - 1;
                markers[3] = close.Index + close.Length - 1;
            }
            return markers;
        }
    }

    /// <summary>
    /// The login of one program to another on the same computer (user id -1). Its credentials are
    /// made from a secret that the code hides; it is not in the repo, so these logins cannot be made.
    /// </summary>
    public static class IntraComputerSecurity
    {
        public static TimeSpan SiteUtcOffset { get; set; }

        /// <summary>The intra-computer account, named by the product's hidden secret.</summary>
        public static string IntraComputerUserName
        {
            get { throw new NotSupportedException("The intra-computer login needs the product's hidden secret."); }
        }

        public static LoginResult GetLoginResult(DateTime serverTime)
        {
            throw new NotSupportedException("The intra-computer login needs the product's hidden secret.");
        }

        public static LoginResult GetLoginResultForServer(DateTime siteLocalTime)
        {
            throw new NotSupportedException("The intra-computer login needs the product's hidden secret.");
        }

        public static LoginResult GetUILoginResult()
        {
            throw new NotSupportedException("The intra-computer login needs the product's hidden secret.");
        }
    }
}
