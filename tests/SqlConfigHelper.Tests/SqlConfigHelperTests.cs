using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;

namespace JALBERIO.Setup.SqlConfigHelper.Tests
{
    // Runs the built SqlConfigHelper.exe under Mono as the installer does.
    public class SqlConfigHelperTests
    {
        // locale: LC_ALL of the process, whose culture gives 033 the user's LCID under Mono.
        static int Run(out string output, string locale, params string[] args)
        {
            // The executable is expected next to the test assembly.
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlConfigHelper.exe");
            // Each argument is wrapped in double quotes so values with spaces stay one argument.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardOutput = true };
            info.EnvironmentVariables["LC_ALL"] = locale;
            using (var p = Process.Start(info))
            {
                // Output is read to the end before waiting, so a full output pipe cannot stall the
                // child while the test waits.
                output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        /// <summary>
        /// Edition 3 with the local machine name is reported as not Express; edition 4 with another
        /// host is reported as not local.
        /// </summary>
        [Theory]
        [InlineData(3, "LOCALHOSTNAME", "ERROR - SQL Server is not Express edition.")]
        [InlineData(4, @"OTHERHOST\SQLEXPRESS", "ERROR - SQL Server is not local. @@SERVERNAME = OTHERHOST\\SQLEXPRESS")]
        public void ServerThatIsNotLocalExpressIsLoggedAndExits0(int edition, string serverName, string expectedLog)
        {
            // A SQL Server stand-in on 127.0.0.1 that reports that edition and server name.
            using (var server = new SqlServerTds.TdsServer(serverName.Replace("LOCALHOSTNAME", Environment.MachineName), edition))
            {
                // A unique log name per run keeps parallel runs apart.
                var log = Path.Combine(Path.GetTempPath(), "sqlconfighelper_" + Guid.NewGuid().ToString("N") + ".log");
                // These refusals are logged, but the tool still exits 0.
                Assert.Equal(0, Run(out _, "C", "/connectionstring", $"Data Source=tcp:127.0.0.1,{server.Port};User ID=sa;Password=x;Connect Timeout=60", "/logfile", log));
                Assert.StartsWith(expectedLog, File.ReadAllText(log));
            }
        }

        /// <summary>
        /// de_DE gives LCID 1031, which the server maps to language id 1; C gives LCID 127, which
        /// is unsupported, so the running language stays 0.
        /// </summary>
        [Theory]
        [InlineData("de_DE.UTF-8", "lcid: 1031\nlangid: 1\n", 1)]
        [InlineData("C", "lcid: 127\nSQL does not support that language\n", 0)]
        public void LocalExpressInstanceTakesTheUsersLanguageAndLocksSa(string locale, string expectedLog, short runningLanguage)
        {
            // A local Express default instance; the invariant culture (LC_ALL=C) has LCID 127, which its language table lacks.
            using (var server = new SqlServerTds.TdsServer(Environment.MachineName, 4))
            {
                // Edition 4 under the local machine name is the local Express case.
                var log = Path.Combine(Path.GetTempPath(), "sqlconfighelper_" + Guid.NewGuid().ToString("N") + ".log");
                Assert.Equal(0, Run(out _, locale, "/connectionstring", $"Data Source=tcp:127.0.0.1,{server.Port};User ID=sa;Password=x;Connect Timeout=60", "/logfile", log));
                // Both locales end by setting a random sa password, even when the language was not
                // set.
                Assert.Equal(expectedLog + "Setting SA password to random value\n", File.ReadAllText(log));
                Assert.Equal(runningLanguage, server.RunningLanguage);
                // The password set on the server parses as a GUID.
                Assert.True(Guid.TryParse(server.SaPassword, out _));
                Assert.True(server.SaDisabled);
            }
        }

        /// <summary>
        /// Each case drops one switch or leaves one without a value, and each gives its own
        /// negative exit code.
        /// </summary>
        [Theory]
        [InlineData(-2, "/LogFile", "x.log")]
        [InlineData(-3, "/logfile", "x.log", "/connectionstring")]
        [InlineData(-4, "/connectionstring", "Server=x")]
        [InlineData(-5, "/connectionstring", "Server=x", "/logfile")]
        public void MissingSwitchesEndWithTheirExitCodes(int expected, params string[] args)
        {
            Assert.Equal(expected & 0xFF, Run(out var output, "C", args) & 0xFF); // Unix keeps the low byte of a negative exit code
            // The error goes to standard output, since no log file may be known yet.
            Assert.StartsWith("ERROR - The ", output);
        }

        [Fact]
        public void UnreachableServerIsLoggedAndExitsMinus1()
        {
            // A free port on 127.0.0.1 that nothing listens on.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            // Port 0 lets the system pick a free port, and stopping the listener leaves nothing on
            // it.
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var log = Path.Combine(Path.GetTempPath(), "sqlconfighelper_" + Guid.NewGuid().ToString("N") + ".log");
            // Exit code -1 shows up as 0xFF after masking; the short timeout keeps the failed
            // connect quick.
            Assert.Equal(0xFF, 0xFF & Run(out _, "C", "/connectionstring", $"Data Source=tcp:127.0.0.1,{port};User ID=sa;Password=x;Connect Timeout=3", "/logfile", log));
            Assert.StartsWith("ERROR - ", File.ReadAllText(log));
        }
    }
}
