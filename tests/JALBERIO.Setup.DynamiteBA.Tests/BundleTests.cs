/*
 * Launches the setup bootstrapper application in a child Mono process through BurnEngineHost.exe
 * and reads the log it writes. RunBundle builds the host command line, waits up to a minute, and
 * returns the exit code together with the log text. The command carries fixed bundle variables,
 * then test-specific host options before the -- separator, then the setup arguments after it. Each
 * test asserts which sequence strategy was chosen, which packages were planned or executed, and
 * which variables were set, or that a bad argument or failed launch condition stops planning.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace JALBERIO.Setup.DynamiteBA.Tests
{
    /// <summary>
    /// Runs the DynamiteBA from its real start in the Burn engine stand-in, as setup.exe would,
    /// and reads the bundle log the engine writes.
    /// </summary>
    public class BundleTests
    {
        static int RunBundle(out string log, string hostOptions, string setupArgs)
        {
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            // A fresh GUID names the log so that runs never share or read each other's log file.
            var logFile = Path.Combine(Path.GetTempPath(), "dynamiteba_" + Guid.NewGuid().ToString("N") + ".log");
            // Backslashes in the setup arguments are doubled because of that splitting, so
            // db1\SQLEXPRESS reaches the bundle as typed. RUNTIMEDIRECTORY is passed empty, and
            // the silent-install test expects the bundle to fill it with this directory.
            var info = new ProcessStartInfo("mono",
                $"\"{Path.Combine(dir, "BurnEngineHost.exe")}\" --ba \"{dir}\" --var WixBundleName=GarvevexServer --var WixBundleVersion=v1.0.0.0 --var RUNTIMEDIRECTORY= {hostOptions} -- -log \"{logFile}\" {setupArgs.Replace("\\", "\\\\")}") // Mono splits arguments as a POSIX shell does
            { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
            using (var p = Process.Start(info))
            {
                // Both redirected streams are drained asynchronously and never awaited; reading
                // them keeps the child from blocking on a full pipe while WaitForExit runs.
                p.StandardOutput.ReadToEndAsync();
                p.StandardError.ReadToEndAsync();
                var ended = p.WaitForExit(60000);
                // A run that has not ended is killed before the assert fails, so it does not
                // outlive the test.
                if (!ended) p.Kill();
                Assert.True(ended, "setup did not end");
                log = File.ReadAllText(logFile);
                return p.ExitCode;
            }
        }

        [Fact]
        public void SilentInstallPlansAppliesAndSetsVariables()
        {
            var code = RunBundle(out var log, "", @"-quiet /SQLSERVER db1\SQLEXPRESS /PDIR ""C:\Program Files\Garvevex""");
            Assert.Equal(0, code);
            Assert.Contains("FullName: JALBERIO.Setup.DynamiteBA.Sequence.Standard.Silent.StandardStrategy", log);
            Assert.Contains("Executed package: GarvevexServer, action: Install", log);
            Assert.Contains("Planned package: SqlConfigHelper, state: Absent, requested: Absent", log);
            Assert.Contains(@"Variable: SQLSERVER = db1\SQLEXPRESS", log);
            Assert.Contains(@"Variable: PDIR = C:\Program Files\Garvevex", log);
            // BaseDirectory ends with a slash, and the bundle is expected to log the directory
            // without it.
            Assert.Contains("Variable: RUNTIMEDIRECTORY = " + AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'), log);
            Assert.Contains("Variable: HOSTNAME = " + System.Net.Dns.GetHostName(), log);
            Assert.Contains("Variable: WixBundleInstalled = 1", log);
        }

        [Fact]
        public void UndefinedSwitchIsReportedAndNothingIsPlanned()
        {
            RunBundle(out var log, "", "-quiet /SQLSERVER db1 /BOGUS 1");
            Assert.Contains("Operator Parameter bogus, was not set.", log);
            Assert.DoesNotContain("Planned package", log);
        }

        [Fact]
        public void SwitchWithoutItsValueIsReported()
        {
            RunBundle(out var log, "", "-quiet /PDIR /SQLSERVER db1");
            Assert.Contains("Right-Operand was required but not provided: PDIR.", log);
            Assert.DoesNotContain("Planned package", log);
        }

        [Fact]
        public void SilentResumeAfterRebootAppliesAndEnds()
        {
            Assert.Equal(0, RunBundle(out var log, "--resume Reboot", "-quiet"));
            Assert.Contains("FullName: JALBERIO.Setup.DynamiteBA.Sequence.Resume.Silent.ResumeStrategy", log);
            Assert.Contains("Executed package: GarvevexServer, action: Install", log);
        }

        [Fact]
        public void PendingRebootFailsLaunchConditionsWithMinus2()
        {
            var code = RunBundle(out var log, "--var RebootPending=1", "-quiet /SQLSERVER db1");
            // Only the low byte is compared because a process exit status keeps eight bits, so -2
            // arrives as 254.
            Assert.Equal(-2 & 0xFF, code & 0xFF);
            Assert.Contains("Launch Condition 'NoRebootRequired' condition met: False", log);
            Assert.DoesNotContain("Planned package", log);
        }

        [Fact]
        public void OlderRelatedBundleChoosesUpgrade()
        {
            Assert.Equal(0, RunBundle(out var log, "--related GarvevexServer=0.9.0.0,Upgrade,MajorUpgrade", "-quiet /SQLSERVER db1"));
            Assert.Contains("FullName: JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Silent.UpgradeStrategy", log);
            Assert.Contains("Executed package: GarvevexServer, action: Install", log);
        }

        [Fact]
        public void NewerRelatedBundleChoosesDowngradeAndInstallsNothing()
        {
            RunBundle(out var log, "--installed --related GarvevexServer=2.0.0.0,Upgrade,Downgrade", "-quiet");
            Assert.Contains("FullName: JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Silent.DowngradeStrategy", log);
            Assert.DoesNotContain("Executed package", log);
        }

        [Fact]
        public void HelpSwitchChoosesHelpSequenceWhoseWindowNeedsWpf()
        {
            // The help text is a WPF window (HelpView); Mono has no WPF, so the run stops there.
            RunBundle(out var log, "", "/?");
            Assert.Contains("sequence: Help", log);
            Assert.Contains("PresentationFramework", log);
        }
    }
}
