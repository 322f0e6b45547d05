// Stand-in for a SQL Server instance, which cannot be had here. It listens on 127.0.0.1, speaks
// TDS 7.4 without encryption (pre-login, login, SQL batches, sp_executesql RPCs) to SqlClient, and
// serves the statements of 033's job: SELECT SERVERPROPERTY('...') and SELECT @@SERVERNAME from the
// properties of the instance it stands for; the LCID look-up in its small sys.syslanguages; the
// configured and running default language (sp_configure, RECONFIGURE); ALTER LOGIN [sa] (password,
// also through the DECLARE/QUOTENAME/EXEC batch, and DISABLE). What it applies it writes to the
// console. Any other statement gets a SQL error message back.
// Start: mono SqlServerTds.exe (settings Port, default 1433, ServerName, default the machine's
// name, and EngineEdition, default 4 Express, in its App.config)
using System;
using System.Collections.Generic;
using System.Configuration;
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
        private readonly TcpListener listener;
        private readonly Dictionary<string, object> properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        // sys.syslanguages: lcid -> langid (us_english, Deutsch, Français, British)
        private static readonly Dictionary<int, short> languages = new Dictionary<int, short> { [1033] = 0, [1031] = 1, [1036] = 2, [2057] = 23 };

        /// <summary>sp_configure 'default language': the configured (staged) and the running langid.</summary>
        public short ConfiguredLanguage, RunningLanguage;
        /// <summary>The sa login: its password (null until set here) and whether it is disabled.</summary>
        public string SaPassword;
        public bool SaDisabled;

        /// <param name="serverName">@@SERVERNAME: MACHINE or MACHINE\INSTANCE.</param>
        /// <param name="engineEdition">SERVERPROPERTY('EngineEdition'): 2 Standard, 3 Enterprise, 4 Express.</param>
        /// <param name="port">0 takes a free port.</param>
        public TdsServer(string serverName, int engineEdition, int port = 0)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            properties["ServerName"] = serverName;
            properties["EngineEdition"] = engineEdition;
            // Only three properties exist here; SQL Server answers many more, such as Edition or
            // InstanceName, which give NULL from this stub.
            properties["ProductVersion"] = "15.0.2000.5";
            listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public static void Main()
        {
            var settings = ConfigurationManager.AppSettings;
            var serverName = string.IsNullOrEmpty(settings["ServerName"]) ? Environment.MachineName : settings["ServerName"];
            using (var server = new TdsServer(serverName, int.Parse(settings["EngineEdition"] ?? "4"), int.Parse(settings["Port"] ?? "1433")))
            {
                Console.WriteLine($"SQL Server stand-in {serverName} (EngineEdition {server.properties["EngineEdition"]}) on 127.0.0.1:{server.Port} (Ctrl+C stops)");
                Thread.Sleep(Timeout.Infinite);
            }
        }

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
                        else if (type == 0x03)
                            Send(stream, Rpc(message));
                        else
                            Send(stream, Error(2812, "Only SQL batches and RPCs are served by this stand-in", 0));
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

        /// <summary>
        /// Every login is accepted, whatever user or password it carries and even while SaDisabled
        /// is set, where SQL Server would refuse with login error 18456.
        /// </summary>
        private byte[] LoginAck()
        {
            var tokens = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            // The database is always master, whatever the login asks for, unlike SQL Server, which
            // switches to the requested or default database.
            EnvChange(tokens, 1, "master", "master");
            // SQL collation Latin1_General_CI_AS
            tokens.Write((byte)0xE3);
            tokens.Write((ushort)8);
            tokens.Write((byte)7);
            tokens.Write((byte)5);
            tokens.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 });
            tokens.Write((byte)0);
            // The packet size is fixed at 4096, where SQL Server would take the size the client
            // asks for in its login.
            EnvChange(tokens, 4, "4096", "4096");
            var name = Encoding.Unicode.GetBytes("Microsoft SQL Server");
            tokens.Write((byte)0xAD);
            tokens.Write((ushort)(1 + 4 + 1 + name.Length + 4));
            tokens.Write((byte)1);
            // TDS 7.4 is acknowledged whatever version the client offers; SQL Server answers with
            // the version it agrees on.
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

        /// <param name="token">0xFD DONE ends a batch, 0xFE DONEPROC an RPC.</param>
        private static void Done(BinaryWriter tokens, ushort status, ushort command, long rows, byte token = 0xFD)
        {
            tokens.Write(token);
            tokens.Write(status);
            tokens.Write(command);
            tokens.Write(rows);
        }

        private byte[] Batch(byte[] message)
        {
            var headers = BitConverter.ToInt32(message, 0);
            return Execute(Encoding.Unicode.GetString(message, headers, message.Length - headers), new Dictionary<string, object>(), 0xFD);
        }

        /// <summary>Runs the statement of an sp_executesql call (procedure 10) with its parameters.</summary>
        private byte[] Rpc(byte[] message)
        {
            var reader = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
            reader.ReadBytes(reader.ReadInt32() - 4);
            // Only sp_executesql, sent by its procedure number 10, is run; SQL Server runs any
            // procedure, by number or by name.
            if (reader.ReadUInt16() != 0xFFFF || reader.ReadUInt16() != 10)
                return Error(2812, "Only sp_executesql is served by the SQL Server stand-in", 0, 0xFE);
            reader.ReadUInt16();
            // The statement, the declaration of the parameters, then the parameters by name.
            var values = new List<KeyValuePair<string, object>>();
            try
            {
                while (reader.BaseStream.Position < message.Length)
                {
                    var name = new string(reader.ReadChars(reader.ReadByte()));
                    reader.ReadByte();
                    values.Add(new KeyValuePair<string, object>(name, ReadValue(reader)));
                }
            }
            catch (NotSupportedException e)
            {
                return Error(8016, e.Message, 0, 0xFE);
            }
            var parameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            foreach (var value in values.GetRange(2, values.Count - 2))
                parameters[value.Key.TrimStart('@')] = value.Value;
            return Execute((string)values[0].Value, parameters, 0xFE);
        }

        /// <summary>Reads the type and value of an RPC parameter: INTN or NVARCHAR (also as nvarchar(max)).</summary>
        private static object ReadValue(BinaryReader reader)
        {
            var type = reader.ReadByte();
            if (type == 0x26)
            {
                reader.ReadByte();
                switch (reader.ReadByte())
                {
                    case 0: return null;
                    case 1: return reader.ReadByte();
                    case 2: return reader.ReadInt16();
                    case 4: return reader.ReadInt32();
                    default: return reader.ReadInt64();
                }
            }
            // Only INTN and NVARCHAR parameters are read; any other type fails the whole call with
            // error 8016, where SQL Server accepts every parameter type.
            if (type != 0xE7)
                throw new NotSupportedException($"Parameter type 0x{type:X2} is not served by the SQL Server stand-in");
            var maxLength = reader.ReadUInt16();
            reader.ReadBytes(5);
            if (maxLength != 0xFFFF)
            {
                var length = reader.ReadUInt16();
                return length == 0xFFFF ? null : Encoding.Unicode.GetString(reader.ReadBytes(length));
            }
            if (reader.ReadUInt64() == ulong.MaxValue)
                return null;
            var text = new MemoryStream();
            for (int chunk; (chunk = reader.ReadInt32()) != 0;)
                text.Write(reader.ReadBytes(chunk), 0, chunk);
            return Encoding.Unicode.GetString(text.ToArray());
        }

        /// <summary>Runs one statement of 033's job against the stand-in's state.</summary>
        private byte[] Execute(string sql, Dictionary<string, object> parameters, byte done)
        {
            sql = sql.Trim().TrimEnd(';');
            Match Statement(string pattern) => Regex.Match(sql, pattern, RegexOptions.IgnoreCase);
            Match match;
            // The first parameter the statement names, outside its string literals (@sql is the batch's own variable).
            var reference = Regex.Match(Regex.Replace(sql, "'(?:[^']|'')*'", "''"), @"(?<!@)@(?!@|sql\b)(\w+)", RegexOptions.IgnoreCase);
            if (reference.Success && !parameters.ContainsKey(reference.Groups[1].Value))
                return Error(137, $"Must declare the scalar variable \"{reference.Value}\".", 1, done);
            var parameter = reference.Success ? parameters[reference.Groups[1].Value] : null;

            // Values come back as int or nvarchar, not as the sql_variant SQL Server gives for
            // SERVERPROPERTY.
            if ((match = Statement(@"^SELECT\s+(?:SERVERPROPERTY\s*\(\s*'(\w+)'\s*\)|@@(SERVERNAME))$")).Success)
            {
                object value;
                if (match.Groups[1].Success)
                    properties.TryGetValue(match.Groups[1].Value, out value);
                else
                    value = properties["ServerName"];
                return Result("", value, true, done);
            }
            if (Statement(@"^SELECT\s+langid\s+FROM\s+sys\.syslanguages\s+WHERE\s+lcid\s*=\s*@\w+$").Success)
            {
                var found = languages.TryGetValue(Convert.ToInt32(parameter), out var language);
                return Result("langid", language, found, done);
            }
            if (Statement(@"^EXEC\s+sp_configure\s+'default language'\s*,\s*@\w+$").Success)
            {
                var langid = Convert.ToInt16(parameter);
                // Only the four langids of languages count as valid; SQL Server accepts the langid
                // of any of its installed languages, which are far more than four.
                if (!languages.ContainsValue(langid))
                    return Error(15129, $"'{langid}' is not a valid value for configuration option 'default language'.", 1, done);
                Console.WriteLine($"sp_configure 'default language' staged: {langid} (was {ConfiguredLanguage}); run RECONFIGURE to install");
                ConfiguredLanguage = langid;
                return NoResult(done);
            }
            if (Statement(@"^RECONFIGURE$").Success)
            {
                Console.WriteLine($"RECONFIGURE: default language {ConfiguredLanguage} running (was {RunningLanguage})");
                RunningLanguage = ConfiguredLanguage;
                return NoResult(done);
            }
            // SET @sql = N'<text>' + QUOTENAME(@P, ''''); EXEC (@sql): runs the text followed by the quoted value.
            if ((match = Statement(@"^DECLARE\s+@sql\s+nvarchar\(max\);\s*SET\s+@sql\s*=\s*N'((?:[^']|'')*)'\s*\+\s*QUOTENAME\(@\w+,\s*''''\);\s*EXEC\s*\(@sql\)$")).Success)
                return Execute(match.Groups[1].Value.Replace("''", "'") + "'" + Convert.ToString(parameter).Replace("'", "''") + "'", parameters, done);
            if ((match = Statement(@"^ALTER\s+LOGIN\s+\[(\w+)\]\s+(?:WITH\s+PASSWORD\s*=\s*'((?:[^']|'')*)'|(DISABLE))$")).Success)
            {
                // Only sa can be altered here; SQL Server alters any existing login the caller has
                // permission to change.
                if (!match.Groups[1].Value.Equals("sa", StringComparison.OrdinalIgnoreCase))
                    return Error(15151, $"Cannot alter the login '{match.Groups[1].Value}', because it does not exist or you do not have permission.", 1, done);
                if (match.Groups[3].Success)
                    SaDisabled = true;
                else
                    SaPassword = match.Groups[2].Value.Replace("''", "'");
                Console.WriteLine(match.Groups[3].Success ? "ALTER LOGIN [sa]: disabled" : "ALTER LOGIN [sa]: password changed");
                return NoResult(done);
            }
            // Anything else, even a valid statement, gets error 2812, which SQL Server keeps for a
            // stored procedure it cannot find.
            return Error(2812, "Statement not served by the SQL Server stand-in: " + sql, 1, done);
        }

        private static byte[] NoResult(byte done)
        {
            var tokens = new BinaryWriter(new MemoryStream());
            Done(tokens, 0, 0, 0, done);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }

        /// <summary>A one-column result (int, smallint or nvarchar) with one row, or none.</summary>
        private static byte[] Result(string column, object value, bool row, byte done)
        {
            var tokens = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
            tokens.Write((byte)0x81);
            tokens.Write((ushort)1);
            tokens.Write(0);
            tokens.Write((ushort)0x0001);
            if (value is int || value is short)
            {
                tokens.Write((byte)0x26);
                tokens.Write((byte)(value is int ? 4 : 2));
            }
            else
            {
                tokens.Write((byte)0xE7);
                tokens.Write((ushort)256);
                tokens.Write(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 });
            }
            tokens.Write((byte)column.Length);
            tokens.Write(Encoding.Unicode.GetBytes(column));
            if (row)
            {
                tokens.Write((byte)0xD1);
                if (value is int number)
                {
                    tokens.Write((byte)4);
                    tokens.Write(number);
                }
                else if (value is short small)
                {
                    tokens.Write((byte)2);
                    tokens.Write(small);
                }
                else if (value == null)
                    tokens.Write((ushort)0xFFFF);
                else
                {
                    var text = Encoding.Unicode.GetBytes((string)value);
                    tokens.Write((ushort)text.Length);
                    tokens.Write(text);
                }
            }
            Done(tokens, 0x10, 0xC1, row ? 1 : 0, done);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }

        /// <summary>
        /// Every error is sent with state 1 and class 16, where SQL Server varies both by error,
        /// for example class 15 for error 137.
        /// </summary>
        private byte[] Error(int number, string text, int line, byte done = 0xFD)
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
            Done(tokens, 0x02, 0, 0, done);
            return ((MemoryStream)tokens.BaseStream).ToArray();
        }
    }
}
