/*
 * Defines the installer's launch conditions, each a LaunchCondition subclass that overrides
 * DetermineIfConditionIsMet and ExceptionMessage. The checks read the service status, drive free
 * space, installed RAM from WMI, Hyper-V feature states through PowerShell, the Windows Installer
 * global mutex, and version numbers. Several classes build their ExceptionMessage inside
 * DetermineIfConditionIsMet. Until a check has run, that message is empty, or, for the service
 * check, lacks the display name.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.Properties;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Management;
using System.Security.AccessControl;
using System.Text.RegularExpressions;
using System.Threading;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    /// <summary>
    /// Requires the service' state to be either Running or Stopped
    /// </summary>
    public class ServiceInExpectedState : LaunchCondition
    {
        private string serviceName;
        /// <summary>
        /// Filled in only when the service is found during the check.
        /// </summary>
        private string displayName;

        public ServiceInExpectedState(ILog log, string serviceName) : base(log)
        {
            this.serviceName = serviceName;
        }

        public override string ExceptionMessage
        {
            get
            {
                // If the check has not found the service, displayName is null and the text reads "
                // (serviceName)".
                return string.Format(Resources.ServiceInUnknownState, displayName + " (" + serviceName + ")");
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // A service that is not installed counts as met, so a fresh install passes.
            if (ServiceController.GetServices().Any(x => x.ServiceName == serviceName))
            {
                var controller = ServiceController.GetServices().Where(x => x.ServiceName == serviceName).Single();
                log.LogMessage("Service (" + serviceName + ") state: " + controller.Status.ToString());
                displayName = controller.DisplayName;
                // Only Running or Stopped passes. A service that is pending, paused or continuing
                // fails the check.
                return controller.Status == ServiceControllerStatus.Running || controller.Status == ServiceControllerStatus.Stopped;
            }
            else
            {
                log.LogMessage("Service (" + serviceName + ") not found");
                return true;
            }
        }
    }

    /// <summary>
    /// Requires a system with enough disk space for the installation
    /// </summary>
    public class SufficientDiskSpace : LaunchCondition
    {

        /// <summary>
        /// The integer product 1048576 is stored as a double, so byte counts divide without
        /// truncation.
        /// </summary>
        const double bytesInMb = 1024 * 1024;
        private double minimumGbRequired;
        private IEngine engine;
        private string errorMessage;

        public SufficientDiskSpace(ILog log, double minimumGbRequired, IEngine engine) : base(log)
        {
            this.minimumGbRequired = minimumGbRequired;
            this.engine = engine;
            this.errorMessage = string.Empty;
        }

        public override string ExceptionMessage
        {
            get
            {
                return errorMessage;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            var installDirectory = engine.DefaultInstallLocation;

            // A PDIR variable overrides the engine's default location only when it is set and
            // names a different path.
            if (engine.StringVariables.Contains("PDIR") && engine.StringVariables["PDIR"] != installDirectory.FullName)
            {
                installDirectory = new DirectoryInfo(engine.StringVariables["PDIR"]);
            }

            // The drive is matched on the root name, case-insensitively, for example "C:\". A UNC
            // or otherwise unmatched root makes Single throw.
            var drive = DriveInfo.GetDrives().Single(x => string.Equals(x.Name, installDirectory.Root.Name, StringComparison.OrdinalIgnoreCase));
            // The GB threshold becomes MB, for example 2.5 GB gives 2560 MB.
            var minimumMb = minimumGbRequired * 1024;
            // The long byte count divided by the double constant gives fractional MB, for example
            // 5368709120 bytes gives 5120 MB.
            var actualMb = drive.AvailableFreeSpace / bytesInMb;
            // An exact match with the minimum passes.
            if (actualMb >= minimumMb)
            {
                log.LogMessage("Available disk space is greater than the minimum required amount: " + minimumMb.ToString("N0") + " MB.");
                return true;
            }
            else
            {
                // The message is built only on failure, with the actual MB first and the required
                // MB second, both formatted with thousands separators and no decimals.
                errorMessage = string.Format(Resources.InsufficientDiskSpace, actualMb.ToString("N0"), minimumMb.ToString("N0"));
                log.LogMessage("Available disk space is lower than the minimum required amount: " + minimumMb.ToString("N0") + " MB.");
                return false;
            }
        }
    }

    /// <summary>
    /// Requires the system to have the recommended memory
    /// Memory size in GB
    /// </summary>
    public class SufficientRam : LaunchCondition
    {

        /// <summary>
        /// 1024.0 forces double arithmetic. This gives 1048576 as a double.
        /// </summary>
        const double bytesInMb = 1024.0 * 1024;
        private double minimumGbRequired;
        private IEngine engine;
        private string errorMessage;

        public SufficientRam(ILog log, double minimumGbRequired, IEngine engine) : base(log)
        {
            this.minimumGbRequired = minimumGbRequired;
            this.engine = engine;
            this.errorMessage = string.Empty;
        }

        public override string ExceptionMessage
        {
            get
            {
                return errorMessage;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // This is the total installed module capacity, not the memory currently free.
            var actualMB = GetPhysicalRAM();
            var minimumMb = minimumGbRequired * 1024;

            if (actualMB >= minimumMb)
            {
                log.LogMessage("Available RAM is greater than the minimum required amount: " + minimumMb.ToString("N0") + " MB.");
                return true;
            }
            else
            {
                errorMessage = string.Format(Resources.InsufficientRAM, actualMB.ToString("N0"), minimumMb.ToString("N0"));
                log.LogMessage("Available RAM is lower than the minimum required amount: " + minimumMb.ToString("N0") + " MB.");
                return false;
            }
        }

        // Gets the installed physical RAM in MB
        private double GetPhysicalRAM()
        {
            
            // Each Win32_PhysicalMemory instance is one memory module. Their Capacity values in
            // bytes are summed, for example two 8 GB modules give 17179869184 bytes, which is
            // 16384 MB.
            var search = new ManagementObjectSearcher("Select * From Win32_PhysicalMemory");
            UInt64 ram = 0;
            foreach (ManagementObject mo in search.Get())
            {
                // Capacity is unboxed directly as UInt64. A value of another boxed type would
                // throw InvalidCastException.
                ram += (UInt64)mo.GetPropertyValue("Capacity");
            }
            // With no modules reported, the result is 0. The check then fails unless the minimum
            // is 0.
            return ram / bytesInMb;
        }
    }

    /// <summary>
    /// Used to trigger a failure with a custom message
    /// </summary>
    public class TriggerFailure : LaunchCondition
    {
        private string message;

        public TriggerFailure(ILog log, string message) : base(log)
        {
            this.message = message;
        }

        public override string ExceptionMessage
        {
            get
            {
                return message;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Never met, so the message passed to the constructor is the text reported for this
            // condition.
            return false;
        }
    }

    /// <summary>
    /// Requires that the installation version is not a patch or build from the previous
    /// </summary>
    public class UpgradeNotSupportedPatchOrBuild : LaunchCondition
    {
        private readonly Version installedVersion;
        private readonly Version nextVersion;
        private readonly bool isDeveloper;

        public UpgradeNotSupportedPatchOrBuild(ILog log, Version installedVersion, Version nextVersion, bool isDeveloper) : base(log)
        {
            this.installedVersion = installedVersion;
            this.nextVersion = nextVersion;
            this.isDeveloper = isDeveloper;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.UpgradeNotSupportedPatchOrBuild;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // A developer build or a machine without an installed version always passes.
            if (isDeveloper || installedVersion == null)
            {
                return true;
            }

            // Passes only when the major or minor number differs, for example 3.2.1 to 3.2.5 fails
            // while 3.2.1 to 3.3.0 passes. Only the major and minor numbers are compared, so a
            // move to a lower major or minor version also passes.
            return nextVersion.Major != installedVersion.Major || nextVersion.Minor != installedVersion.Minor;
        }
    }

    /// <summary>
    /// Requires the system to have virtualization enabled
    /// </summary>
    public class VirtualizationIsEnabled : LaunchCondition
    {
        private string errorMessage;
        private IEnvironment environment;

        public VirtualizationIsEnabled(ILog log, IEnvironment environment) : base(log)
        {
            this.errorMessage = string.Empty;
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return errorMessage;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Each query starts its own PowerShell process. All three run, whatever the OS type.
            var isVirtualizationEnabled = IsHyperVFeatureEnabled("Get-WindowsOptionalFeature -FeatureName Microsoft-Hyper-V -Online");
            var isHyperVHypervisorEnabled = IsHyperVFeatureEnabled("Get-WindowsOptionalFeature -FeatureName Microsoft-Hyper-V-Hypervisor -Online");
            var isHyperVServicesEnabled = IsHyperVFeatureEnabled("Get-WindowsOptionalFeature -FeatureName Microsoft-Hyper-V-Services -Online");

            // Because && binds tighter than ||, the condition is two alternatives. A server needs
            // only the Hyper-V feature. Other systems need all three features.
            if (environment.IsServerOs && isVirtualizationEnabled || //On server the Hyper-V check is sufficient
                !environment.IsServerOs && isVirtualizationEnabled && isHyperVHypervisorEnabled && isHyperVServicesEnabled) //On non-server we check Hyper-V, Hypervisor and Services are enabled
            {
                log.LogMessage("Hyper-V and Virtualization are enabled.");
                return true;
            }

            // Called without arguments, this yields the resource text itself as the message.
            errorMessage = string.Format(Resources.VirtualizationIsDisabled);
            log.LogMessage("Hyper-V and Virtualization are disabled.");
            return false;
        }
        
        private bool IsHyperVFeatureEnabled(string command)
        {
            // Matches the "State : Enabled" line of Get-WindowsOptionalFeature output, with any
            // spacing around the colon. Empty output, for example from a failed command, gives
            // false.
            Regex regex = new Regex("State\\s*:\\s*Enabled");
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.FileName = "powershell.exe";
            // The command is wrapped in double quotes for the -Command argument. The commands
            // passed here contain no quotes of their own.
            startInfo.Arguments = $"-Command \"{command}\"";
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardOutput = true;
            startInfo.RedirectStandardError = true;
            startInfo.CreateNoWindow = true;

            using (Process process = new Process())
            {
                process.StartInfo = startInfo;
                process.Start();
                // ReadToEnd returns once PowerShell closes its output. The exit code is not
                // consulted, only the text.
                string output = process.StandardOutput.ReadToEnd();

                return regex.IsMatch(output);
            }
        }
    }

    /// <summary>
    /// Requires the Windows Installer to not be busy with another installation
    /// </summary>
    public class WindowsInstallerNotRunning : LaunchCondition
    {
        public WindowsInstallerNotRunning(ILog log) : base(log)
        {
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.WindowsIsUpdating;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            try
            {
                // Windows Installer holds this global mutex while it is executing an installation.
                // Synchronize rights are requested to wait on it and Modify rights to release it.
                var mutex = Mutex.OpenExisting("Global\\_MSIExecute", MutexRights.Synchronize | MutexRights.Modify);
                // Waits up to 500 ms. Acquiring the mutex means no installation currently holds
                // it, so it is released right away so that it is not kept from Windows Installer.
                var evaluation = mutex.WaitOne(500, false);
                if (evaluation)
                {
                    mutex.ReleaseMutex();
                }
                else
                {
                    log.LogMessage("Windows Installer is busy");
                }
                // True when the mutex was acquired, false when another installation still held it
                // after 500 ms.
                return evaluation;
            }
            catch (WaitHandleCannotBeOpenedException)
            {
                // Will be thrown when there's no installer process running
            }
            catch (ObjectDisposedException)
            {
                // Will be thrown when there's no installer process running
            }
            // Reached only when the mutex could not be opened or was disposed, which counts as the
            // installer being idle.
            return true;
        }
    }
}
