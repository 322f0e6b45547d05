// Stand-in for a SQL Server instance, which cannot be had here. It listens on 127.0.0.1 (a free
// port), speaks TDS 7.4 without encryption (pre-login, login, SQL batches) to SqlClient, and
// answers the server-property queries a setup tool asks -- SELECT SERVERPROPERTY('...') and
// SELECT @@SERVERNAME -- from the properties of the instance it stands for.
// Any other statement gets a SQL error message back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServerTds
{
    public class TdsServer : IDisposable
    {
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        private readonly Dictionary<string, object> properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        /// <param name="serverName">@@SERVERNAME: MACHINE or MACHINE\INSTANCE.</param>
        /// <param name="engineEdition">SERVERPROPERTY('EngineEdition'): 2 Standard, 3 Enterprise, 4 Express.</param>
        public TdsServer(string serverName, int engineEdition)
        {
            properties["ServerName"] = serverName;
            properties["EngineEdition"] = engineEdition;
            properties["ProductVersion"] = "15.0.2000.5";
            listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public void Dispose() => listener.Stop();

        private void Accept()
        {
            try
            {
                while (true)
                {
                    var client = listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                try
                {
                    while (true)
                    {
                        var message = ReadMessage(stream, out var type);
                        if (message == null)
                            return;
                        if (type == 0x12)
                            Send(stream, PreLogin());
                        else if (type == 0x10)
                            Send(stream, LoginAck());
                        else if (type == 0x01)
                            Send(stream, Batch(message));
                        else
                            Send(stream, Error(2812, "Only SQL batches are served by this stand-in", 0));
                    }
                }
                catch (IOException) { }
            }
        }

        /// <summary>Reads the packets of one message up to the end-of-message status.</summary>
        private static byte[] ReadMessage(Stream stream, out byte type)
        {
            var message = new MemoryStream();
            type = 0;
            while (true)
            {
                var header = ReadExactly(stream, 8);
                if (header == null)
                    return null;
                type = header[0];
                var length = (header[2] << 8) | header[3];
                var body = ReadExactly(stream, length - 8);
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0)
                    return message.ToArray();
            }
        }

        private static byte[] ReadExactly(Stream stream, int count)
        {
            var buffer = new byte[count];
            for (var read = 0; read < count;)
            {
                var n = stream.Read(buffer, read, count - read);
                if (n == 0)
                    return null;
                read += n;
            }
            return buffer;
        }

        /// <summary>Sends a tabular-result message (type 4) in packets of at most 4096 bytes.</summary>
        private static void Send(Stream stream, byte[] payload)
        {
            byte packetId = 1;
            for (var offset = 0; offset < payload.Length || offset == 0; packetId++)
            {
                var size = Math.Min(4096 - 8, payload.Length - offset);
                var last = offset + size >= payload.Length;
                var packet = new byte[size + 8];
                packet[0] = 0x04;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)(packet.Length >> 8);
                packet[3] = (byte)packet.Length;
                packet[6] = packetId;
                Array.Copy(payload, offset, packet, 8, size);
                stream.Write(packet, 0, packet.Length);
                offset += size;
                if (last)
                    break;
            }
        }

        private static byte[] PreLogin()
        {
            // Options: VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS; then their data.
            var data = new byte[] { 15, 0, 0x07, 0xD0, 0, 0, /* enc */ 2, /* instopt */ 0, /* thread */ 0, 0, 0, 0, /* mars */ 0 };
            var table = new MemoryStream();
            byte[][] options = { new byte[] { 0, 0, 6 }, new byte[] { 1, 6, 1 }, new byte[] { 2, 7, 1 }, new byte[] { 3, 8, 4 }, new byte[] { 4, 12, 1 } };
            var start = options.Length * 5 + 1;
            foreach (var option in options)
                table.Write(new byte[] { option[0], (byte)((start + option[1]) >> 8), (byte)(start + option[1]), 0, option[2] }, 0, 5);
            table.WriteByte(0xFF);
            table.Write(data, 0, data.Length);
            return table.ToArray();
        }

        private byte[] LoginAck()
        {
            var tokens = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            EnvChange(tokens, 1, "master", "master");
            // SQL collation Latin1_General_CI_AS
            tokens.Write((byte)0xE3);
            tokens.Write((ushort)8);
            tokens.Write((byte)7);
            tokens.Write((byte)5);
            tokens.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 });
            tokens.Write((byte)0);
            EnvChange(tokens, 4, "4096", "4096");
            var name = Encoding.Unicode.GetBytes("Microsoft SQL Server");
            tokens.Write((byte)0xAD);
            tokens.Write((ushort)(1 + 4 + 1 + name.Length + 4));
            tokens.Write((byte)1);
            tokens.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            tokens.Write((byte)(name.Length / 2));
            tokens.Write(name);
            var version = new Version((string)properties["ProductVersion"]);
            tokens.Write(new byte[] { (byte)version.Major, (byte)version.Minor, (byte)(version.Build >> 8), (byte)version.Build });
            Done(tokens, 0, 0, 0);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }

        private static void EnvChange(BinaryWriter tokens, byte type, string newValue, string oldValue)
        {
            tokens.Write((byte)0xE3);
            tokens.Write((ushort)(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2));
            tokens.Write(type);
            tokens.Write((byte)newValue.Length);
            tokens.Write(Encoding.Unicode.GetBytes(newValue));
            tokens.Write((byte)oldValue.Length);
            tokens.Write(Encoding.Unicode.GetBytes(oldValue));
        }

        private static void Done(BinaryWriter tokens, ushort status, ushort command, long rows)
        {
            tokens.Write((byte)0xFD);
            tokens.Write(status);
            tokens.Write(command);
            tokens.Write(rows);
        }

        /// <summary>Answers one SELECT of a server property with a one-row, one-column result.</summary>
        private byte[] Batch(byte[] message)
        {
            var headers = BitConverter.ToInt32(message, 0);
            var sql = Encoding.Unicode.GetString(message, headers, message.Length - headers).Trim().TrimEnd(';');
            var match = Regex.Match(sql, @"^SELECT\s+(?:SERVERPROPERTY\s*\(\s*'(\w+)'\s*\)|@@(SERVERNAME))$", RegexOptions.IgnoreCase);
            if (!match.Success)
                return Error(2812, "Statement not served by the SQL Server stand-in: " + sql, 1);
            object value;
            if (match.Groups[1].Success)
                properties.TryGetValue(match.Groups[1].Value, out value);
            else
                value = properties["ServerName"];

            var tokens = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            tokens.Write((byte)0x81);
            tokens.Write((ushort)1);
            tokens.Write(0);
            tokens.Write((ushort)0x0001);
            if (value is int)
            {
                tokens.Write((byte)0x26);
                tokens.Write((byte)4);
            }
            else
            {
                tokens.Write((byte)0xE7);
                tokens.Write((ushort)256);
                tokens.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 });
            }
            tokens.Write((byte)0);
            tokens.Write((byte)0xD1);
            if (value is int number)
            {
                tokens.Write((byte)4);
                tokens.Write(number);
            }
            else if (value == null)
                tokens.Write((ushort)0xFFFF);
            else
            {
                var text = Encoding.Unicode.GetBytes((string)value);
                tokens.Write((ushort)text.Length);
                tokens.Write(text);
            }
            Done(tokens, 0x10, 0xC1, 1);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }

        private byte[] Error(int number, string text, int line)
        {
            var server = (string)properties["ServerName"];
            var tokens = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            tokens.Write((byte)0xAA);
            tokens.Write((ushort)(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4));
            tokens.Write(number);
            tokens.Write((byte)1);
            tokens.Write((byte)16);
            tokens.Write((ushort)text.Length);
            tokens.Write(Encoding.Unicode.GetBytes(text));
            tokens.Write((byte)server.Length);
            tokens.Write(Encoding.Unicode.GetBytes(server));
            tokens.Write((byte)0);
            tokens.Write(line);
            Done(tokens, 0x02, 0, 0);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }
    }
}
