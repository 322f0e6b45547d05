/*
 * Runs the built API as its own dotnet process from a copy of the test output folder. Its
 * appsettings.json sets loopback, a free port, encryption on and console logging. The test reads
 * the process output until it exits or 60 seconds pass, killing it on timeout. It then expects a
 * listening line with the port, the service name, the shutdown line and exit code 0.
 */
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using Xunit;

namespace Evvedor.Service.NextGen.Api.Tests;

public class StartupTests
{
    [Fact]
    public void Service_starts_and_stops_at_the_Thales_signature_check()
    {
        // The service as installed: its files, appsettings.json on 127.0.0.1 and a free port, and a
        // NextGenService folder without the vendor-signed Thales libraries.
        var root = Directory.CreateTempSubdirectory("nextgen-start").FullName;
        try
        {
            var bin = Path.Combine(root, "bin");
            Directory.CreateDirectory(bin);
            foreach (var file in Directory.GetFiles(AppContext.BaseDirectory))
                File.Copy(file, Path.Combine(bin, Path.GetFileName(file)));
            Directory.CreateDirectory(Path.Combine(root, "NextGenService"));
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // The port is read and the listener stopped, freeing the port for the service to bind.
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // In a $$$ raw string, {{{root}}} and {{{port}}} are interpolated, while single braces
            // stay literal JSON.
            File.WriteAllText(Path.Combine(bin, "appsettings.json"), $$$"""
                {"ApplicationSettings":{"DataBaseFilePath":"{{{root}}}","DeviceIdFilePath":"{{{root}}}/DeviceId.txt","IpAddressFilePath":"{{{root}}}/Ip.txt",
                 "BaseUrl":"http://127.0.0.1","Port":"{{{port}}}","EnableEncryption":"true"},
                 "NLog":{"targets":{"console":{"type":"Console"}},"rules":[{"logger":"*","minLevel":"Info","writeTo":"console"}]}}
                """);

            using var process = Process.Start(new ProcessStartInfo("dotnet", Path.Combine(bin, "Evvedor.Service.NextGen.Api.dll"))
            {
                WorkingDirectory = bin, RedirectStandardOutput = true, RedirectStandardError = true
            })!;
            // Reading begins before the wait, so a full output pipe cannot block the process.
            var output = process.StandardOutput.ReadToEndAsync();
            if (!process.WaitForExit(60000))
                process.Kill(true);

            // The listening line names localhost with the configured port.
            Assert.Contains("Now listening on: http://localhost:" + port, output.Result);
            Assert.Contains("Next Gen License Service", output.Result);
            Assert.Contains("Application is shutting down", output.Result);
            Assert.Equal(0, process.ExitCode);
        }
        finally
        {
            // Removes the copied files and the data folder even when an assertion fails.
            Directory.Delete(root, true);
        }
    }
}
