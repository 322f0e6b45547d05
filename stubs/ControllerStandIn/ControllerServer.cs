// Stand-in for the supervisor web server (IIS, /GarvevexIII/WS/) that 057 and 058 reach with SOAP 1.1
// over HTTPS and HTTP: LoginService.asmx (LoginOverSecureConnection, GetPublicKey, Login, Logout) and
// MonitoringAndCommanding.asmx (ReadPropertyMultiple, WritePropertyMultiple, SendCommand, GetNavView),
// answered from a DeviceTable, under /GarvevexIII/WS/ and the tool's /GarvevexIII/Tool/. The device file
// service and the tool's archive service (067, 071) are in ControllerServer.Tool.cs. Refusals come back
// as SOAP faults; a refused login as the service raises it ("Invalid Credentials").
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;

namespace ControllerStandIn
{
    public sealed partial class ControllerServer : IDisposable
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace Login = "http://solretra.com/GarvevexIII/WebServices/Security/LoginService/";
        static readonly XNamespace Monitoring = "http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding";
        static readonly XNamespace XmlEnc = "http://www.w3.org/2001/04/xmlenc#";

        readonly DeviceTable table;
        readonly X509Certificate2 certificate;
        readonly TcpListener listener;
        // The key legacy clients wrap their login key with (058 GetPublicKey, Login).
        readonly RSACryptoServiceProvider loginKey = new RSACryptoServiceProvider(1024);

        /// <summary>Listens on 127.0.0.1 at <paramref name="port"/> (0: a free one); HTTPS when a certificate is given.</summary>
        public ControllerServer(DeviceTable table, int port, X509Certificate2 certificate = null)
        {
            this.table = table;
            this.certificate = certificate;
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            Task.Run(Accept);
        }

        public int Port { get; }

        public void Dispose()
        {
            listener.Stop();
            loginKey.Dispose();
        }

        async Task Accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = await listener.AcceptTcpClientAsync(); }
                catch (Exception) { return; } // stopped
                _ = Task.Run(() => Serve(client));
            }
        }

        async Task Serve(TcpClient client)
        {
            using (client)
            {
                try
                {
                    Stream stream = client.GetStream();
                    if (certificate != null)
                    {
                        var ssl = new SslStream(stream);
                        await ssl.AuthenticateAsServerAsync(certificate, false, SslProtocols.Tls12, false);
                        stream = ssl;
                    }
                    var (path, body) = ReadRequest(stream);
                    int status = 200;
                    XElement answer;
                    try
                    {
                        answer = Answer(path, XDocument.Parse(body));
                    }
                    catch (Exception e)
                    {
                        status = 500;
                        answer = new XElement(Soap + "Fault",
                            new XElement("faultcode", "soap:" + (e is DeviceTableException ? "Server" : "Client")),
                            new XElement("faultstring", e is DeviceTableException d && d.Code == DeviceTable.InvalidCredentials ? e.Message
                                : "System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> Exception: " + e.Message));
                    }
                    var envelope = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", answer));
                    var content = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + envelope.ToString(SaveOptions.DisableFormatting));
                    // Every response closes its connection, so each connection carries exactly one
                    // request, whereas IIS keeps HTTP/1.1 connections open for further requests by
                    // default.
                    var head = Encoding.ASCII.GetBytes($"HTTP/1.1 {status} {(status == 200 ? "OK" : "Internal Server Error")}\r\n" +
                        $"Content-Type: text/xml; charset=utf-8\r\nContent-Length: {content.Length}\r\nConnection: close\r\n\r\n");
                    stream.Write(head, 0, head.Length);
                    stream.Write(content, 0, content.Length);
                    stream.Flush();
                }
                catch (Exception) { } // the client went away or the handshake failed
            }
        }

        /// <summary>Reads one HTTP request: its path and its body (Content-Length bytes, UTF-8).</summary>
        static (string Path, string Body) ReadRequest(Stream stream)
        {
            string ReadLine()
            {
                var line = new StringBuilder();
                int b;
                while ((b = stream.ReadByte()) >= 0 && b != '\n')
                    if (b != '\r') line.Append((char)b);
                return line.ToString();
            }
            var path = ReadLine().Split(' ').ElementAtOrDefault(1) ?? "";
            int length = 0;
            string header;
            while ((header = ReadLine()).Length > 0)
            {
                var colon = header.IndexOf(':');
                var name = colon < 0 ? header : header.Substring(0, colon).Trim();
                if (name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase))
                    length = int.Parse(header.Substring(colon + 1).Trim());
                if (name.Equals("Expect", StringComparison.OrdinalIgnoreCase))
                {
                    var proceed = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n");
                    stream.Write(proceed, 0, proceed.Length);
                }
            }
            // Only Content-Length sizes the body. A chunked request, which IIS accepts, leaves the
            // length at 0 and the body empty, so XDocument.Parse fails and the client gets a 500
            // fault.
            var body = new byte[length];
            for (int read = 0, n; read < length; read += n)
                if ((n = stream.Read(body, read, length - read)) == 0)
                    throw new IOException("Request body cut short");
            return (path, Encoding.UTF8.GetString(body));
        }

        XElement Answer(string path, XDocument request)
        {
            var operation = request.Root.Element(Soap + "Body")?.Elements().FirstOrDefault()
                ?? throw new SoapFaultException("No operation in the SOAP body");
            var name = operation.Name.LocalName;
            if (Is(path, "Security/LoginService.asmx"))
            {
                switch (name)
                {
                    case "LoginOverSecureConnection":
                        if (certificate == null)
                            throw new SoapFaultException("LoginOverSecureConnection needs a secure connection");
                        var credentials = operation.Descendants(Login + "Credentials").First();
                        return LoginAnswer(name, (string)credentials.Element(Login + "UserName"), table.Login((string)credentials.Element(Login + "UserName"), (string)credentials.Element(Login + "Password")));
                    case "GetPublicKey":
                        return new XElement(Login + "GetPublicKeyResponse", new XElement(Login + "GetPublicKeyResult", XElement.Parse(loginKey.ToXmlString(false))));
                    case "Login":
                        var legacy = XElement.Parse(Encoding.UTF8.GetString(DecryptLegacyCredentials(operation.Descendants(XmlEnc + "EncryptedData").First())));
                        var user = (string)legacy.Element(Login + "UserName");
                        return LoginAnswer(name, user, table.Login(user, (string)legacy.Element(Login + "Password"), hashed: true));
                    case "Logout":
                        table.Logout(Token(request));
                        return new XElement(Login + "LogoutResponse");
                }
            }
            else if (Is(path, "Item/MonitoringAndCommanding.asmx"))
            {
                if (!table.IsLoggedIn(Token(request)))
                    throw new SoapFaultException("Invalid security token");
                XElement Request(string element) => operation.Element(Monitoring + element)?.Elements().First() ?? throw new SoapFaultException("Missing " + element);
                switch (name)
                {
                    case "ReadPropertyMultiple":
                        return Response(name, table.Read(Request("readRequest")));
                    case "WritePropertyMultiple":
                        return new XElement(Monitoring + name + "Response", Qualified(table.Write(Request("writeRequest")), Monitoring));
                    case "SendCommand":
                        // The data layer's pass-through (046) sends its command unqualified: it is read as Core.
                        var command = Request("commandRequest");
                        foreach (var e in command.DescendantsAndSelf().Where(e => e.Name.Namespace != XmlSerializingExtensions.CoreNamespace))
                            e.Name = XmlSerializingExtensions.CoreNamespace + e.Name.LocalName;
                        // Its answer carries the command's id (or user id), as a device answers it.
                        var answer = table.Command((string)operation.Element(Monitoring + "reference"), command);
                        if (answer.Attribute("id") == null && answer.Attribute("userId") == null)
                            answer.Add(command.Attributes().Where(a => a.Name == "id" || a.Name == "userId").Select(a => new XAttribute(a)));
                        return Response(name, answer);
                    case "GetNavView":
                        var reference = (string)operation.Element(Monitoring + "reference") ?? "";
                        var host = (string)operation.Element(Monitoring + "recursiveDepth") == "0" && reference == "";
                        var nodes = host
                            ? table.Children("").Take(1)
                            : reference == "" ? table.Children("") : table.Children(table.Find(reference).Reference);
                        XElement Node(DeviceObject o, object children) => new XElement(XmlSerializingExtensions.CoreNamespace + "node", o.Type == null ? null : new XAttribute("type", o.Type),
                            new XAttribute("reference", o.Reference), new XAttribute("classid", o.ClassId ?? "0"), new XAttribute("itemName", o.Name ?? ""), children);
                        // A navView (Core, as 067 reads it) whose node is the one asked for, its children under it.
                        var children = nodes.Select(o => Node(o, null)).ToList();
                        return Response(name, new XElement(XmlSerializingExtensions.CoreNamespace + "navView", host ? children[0]
                            : Node(reference == "" ? new DeviceObject { Reference = "", Type = "site" } : table.Find(reference), children)));
                }
            }
            else if (Is(path, "DeviceServices/Device.asmx"))
                return DeviceService(name, operation, request);
            else if (Is(path, "Archive/Archive.asmx"))
                return ArchiveService(name, operation, request);
            throw new SoapFaultException($"Unknown operation {name} at {path}");
        }

        /// <summary>A service of the supervisor (/GarvevexIII/WS/) or of the tool (/GarvevexIII/Tool/).</summary>
        static bool Is(string path, string service) =>
            path.EndsWith("/GarvevexIII/WS/" + service, StringComparison.OrdinalIgnoreCase) || path.EndsWith("/GarvevexIII/Tool/" + service, StringComparison.OrdinalIgnoreCase);

        /// <summary>Puts the elements without a namespace into the service's, as its generated clients read them.</summary>
        static XElement Qualified(XElement element, XNamespace ns)
        {
            foreach (var e in element.DescendantsAndSelf().Where(e => e.Name.Namespace == XNamespace.None))
                e.Name = ns + e.Name.LocalName;
            return element;
        }

        static XElement Response(string operation, object content) =>
            new XElement(Monitoring + operation + "Response", new XElement(Monitoring + operation + "Result", content));

        static XElement LoginAnswer(string operation, string userName, (int UserId, string Token) login) =>
            new XElement(Login + operation + "Response", new XElement(Login + operation + "Result",
                new XElement(Login + "UserId", login.UserId), new XElement(Login + "UserName", userName),
                new XElement(Login + "securityToken", new XElement(Login + "token", login.Token))));

        /// <summary>The token of the login result that 057 puts in the SOAP header of a request.</summary>
        static string Token(XDocument request) =>
            request.Root.Element(Soap + "Header")?.Descendants().FirstOrDefault(e => e.Name.LocalName == "securityToken")?.Elements().FirstOrDefault()?.Value;

        /// <summary>Opens the credentials of a legacy login (058): the RC2 key comes wrapped with the
        /// login key (PKCS#1), the initialisation vector stands before the cipher value.</summary>
        byte[] DecryptLegacyCredentials(XElement encryptedData)
        {
            var wrappedKey = System.Convert.FromBase64String((string)encryptedData.Descendants(XmlEnc + "EncryptedKey").Descendants(XmlEnc + "CipherValue").First());
            var cipherData = encryptedData.Element(XmlEnc + "CipherData");
            using (var rc2 = RC2.Create())
            {
                var key = loginKey.Decrypt(wrappedKey, false);
                rc2.EffectiveKeySize = key.Length * 8;
                rc2.Key = key;
                rc2.IV = System.Convert.FromBase64String((string)cipherData.Element(XmlEnc + "InitVector"));
                var cipher = System.Convert.FromBase64String((string)cipherData.Element(XmlEnc + "CipherValue"));
                using (var decryptor = rc2.CreateDecryptor())
                    return decryptor.TransformFinalBlock(cipher, 0, cipher.Length);
            }
        }
    }

    /// <summary>A request the server cannot take (malformed, not logged in, unknown operation).</summary>
    public class SoapFaultException : Exception
    {
        public SoapFaultException(string message) : base(message) { }
    }
}
