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
        static int Run(out string output, params string[] args)
        {
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlConfigHelper.exe");
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardOutput = true };
            using (var p = Process.Start(info))
            {
                output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        [Theory]
        [InlineData(3, "LOCALHOSTNAME", "ERROR - SQL Server is not Express edition.")]
        [InlineData(4, @"OTHERHOST\SQLEXPRESS", "ERROR - SQL Server is not local. @@SERVERNAME = OTHERHOST\\SQLEXPRESS")]
        public void ServerThatIsNotLocalExpressIsLoggedAndExits0(int edition, string serverName, string expectedLog)
        {
            // A SQL Server stand-in on 127.0.0.1 that reports that edition and server name.
            using (var server = new SqlServerTds.TdsServer(serverName.Replace("LOCALHOSTNAME", Environment.MachineName), edition))
            {
                var log = Path.Combine(Path.GetTempPath(), "sqlconfighelper_" + Guid.NewGuid().ToString("N") + ".log");
                Assert.Equal(0, Run(out _, "/connectionstring", $"Data Source=tcp:127.0.0.1,{server.Port};User ID=sa;Password=x;Connect Timeout=5", "/logfile", log));
                Assert.StartsWith(expectedLog, File.ReadAllText(log));
            }
        }

        [Theory]
        [InlineData(-2, "/LogFile", "x.log")]
        [InlineData(-3, "/logfile", "x.log", "/connectionstring")]
        [InlineData(-4, "/connectionstring", "Server=x")]
        [InlineData(-5, "/connectionstring", "Server=x", "/logfile")]
        public void MissingSwitchesEndWithTheirExitCodes(int expected, params string[] args)
        {
            Assert.Equal(expected & 0xFF, Run(out var output, args) & 0xFF); // Unix keeps the low byte of a negative exit code
            Assert.StartsWith("ERROR - The ", output);
        }

        [Fact]
        public void UnreachableServerIsLoggedAndExitsMinus1()
        {
            // A free port on 127.0.0.1 that nothing listens on.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var log = Path.Combine(Path.GetTempPath(), "sqlconfighelper_" + Guid.NewGuid().ToString("N") + ".log");
            Assert.Equal(0xFF, 0xFF & Run(out _, "/connectionstring", $"Data Source=tcp:127.0.0.1,{port};User ID=sa;Password=x;Connect Timeout=3", "/logfile", log));
            Assert.StartsWith("ERROR - ", File.ReadAllText(log));
        }
    }
}
