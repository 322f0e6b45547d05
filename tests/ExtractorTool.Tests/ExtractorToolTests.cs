/*
 * Runs the built extractor program as a child process under mono, each test in a fresh temporary
 * folder, and checks its exit code and the files it leaves. The -p folder holds bundle files, -c
 * receives a certificate, -u selects the update mode, and -l or -g names a log. The tests show
 * Replace deleting an older bundle, newest keeping a newer one, and a file given as -p ending with
 * exit code 3.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace ExtractorTool.Tests
{
    public class ExtractorToolTests
    {
        // Runs the built ExtractorTool.exe under Mono as a user does; its payload is 006_ExtractorTool/payload.
        static int Run(params string[] args)
        {
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExtractorTool.exe");
            // Each argument is wrapped in double quotes, so temp paths that contain spaces stay
            // single arguments.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\""))) { UseShellExecute = false };
            // Blocks until the tool exits, then returns its exit code for the tests to compare.
            using (var p = Process.Start(info)) { p.WaitForExit(); return p.ExitCode; }
        }

        static string NewDir()
        {
            var dir = Path.Combine(Path.GetTempPath(), "extractor_" + Guid.NewGuid().ToString("N"));
            // The p subfolder is the packages folder passed with -p.
            Directory.CreateDirectory(Path.Combine(dir, "p"));
            return dir;
        }

        [Fact]
        public void ReplaceDeletesOlderBundleAndWritesPayload()
        {
            var dir = NewDir();
            File.WriteAllText(Path.Combine(dir, "p", "exampletools-11.bundle"), "old");
            var code = Run("-p", Path.Combine(dir, "p"), "-c", Path.Combine(dir, "c"), "-u", "Replace", "-l", Path.Combine(dir, "x.log"));
            Assert.Equal(0, code);
            // The existing version 11 is older than the payload's 12, so Replace removes it and
            // writes 12 along with the certificate.
            Assert.False(File.Exists(Path.Combine(dir, "p", "exampletools-11.bundle")));
            Assert.StartsWith("example tools bundle", File.ReadAllText(Path.Combine(dir, "p", "exampletools-12.bundle")));
            Assert.True(File.Exists(Path.Combine(dir, "c", "example.cert")));
        }

        [Fact]
        public void NewestKeepsNewerBundle()
        {
            var dir = NewDir();
            File.WriteAllText(Path.Combine(dir, "p", "exampletools-13.bundle"), "newer");
            // The mode is given in lower case here and capitalised in the test above; both are
            // accepted.
            Assert.Equal(0, Run("-p", Path.Combine(dir, "p"), "-c", Path.Combine(dir, "c"), "-u", "newest", "-l", Path.Combine(dir, "x.log")));
            Assert.Equal("newer", File.ReadAllText(Path.Combine(dir, "p", "exampletools-13.bundle")));
            // The existing 13 is newer than the payload's 12, so 12 is not written and 13 keeps
            // its content.
            Assert.False(File.Exists(Path.Combine(dir, "p", "exampletools-12.bundle")));
        }

        [Fact]
        public void PackagesPathThatIsAFileEndsWithCode3AndIsLogged()
        {
            var dir = NewDir();
            var file = Path.Combine(dir, "p", "afile");
            File.WriteAllText(file, "");
            Assert.Equal(3, Run("-p", file, "-c", Path.Combine(dir, "c"), "-g", Path.Combine(dir, "burn.log")));
            // With -g naming burn.log, the tool's own log is written in the same folder as
            // burn_bundle_extractor.log.
            Assert.NotEmpty(File.ReadAllText(Path.Combine(dir, "burn_bundle_extractor.log")));
        }
    }
}
