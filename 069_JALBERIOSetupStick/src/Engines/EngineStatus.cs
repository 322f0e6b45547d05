/*
 * Tracks the progress and outcome of a bootstrapper run by subscribing to the engine's plan,
 * cache, execute and apply events in the constructor and folding them into a step count, a
 * percentage, a user-facing message and an exit code. Planning counts steps and records the
 * packages that will be present, while caching and execution record download, disk and package
 * failures. ApplyComplete turns that state into the final message and exit code, starts services
 * after a clean install, repair or modify, and raises Complete. Listeners get Progress for each
 * step and ElevationFailed when elevation is refused, and Cancel sets a flag that later execution
 * callbacks turn into a cancel result. After a failed install, or when the view closes with
 * nothing planned while the action is still unknown, the bundle is found in the registry uninstall
 * entries and its cached copy is run silently to remove it.
 */
namespace JALBERIO.Setup.Stick.Engines
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
    using Microsoft.Win32;
    using Properties;
    using ErrorEventArgs = Microsoft.Tools.WindowsInstallerXml.Bootstrapper.ErrorEventArgs;

    public class EngineStatus : IEngineStatus
    {
        #region - Public Member Variables -

        /// <summary>
        /// Read by the planning, execution and completion handlers to choose the Modify override,
        /// the message verb and the steps taken after apply.
        /// </summary>
        public LaunchAction Action { get; set; }

        /// <summary>
        /// Set by Cancel or by an elevation error; once true, each execute-package begin, complete
        /// and MSI message callback answers Result.Cancel.
        /// </summary>
        public bool IsCancelled { get; private set; }

        /// <summary>
        /// Starts at the value given to the constructor and is then replaced by the engine's
        /// overall execute percentage on every ExecuteProgress.
        /// </summary>
        public double PercentComplete { get; private set; }

        public string Message { get; private set; }

        public bool IsElevated
        {
            // True only when the engine's WixBundleElevated numeric variable is exactly 1.
            get { return this.bootstrapperApplication.Engine.NumericVariables["WixBundleElevated"] == 1; }
        }

        /// <summary>
        /// Starts at 1 and gains one for each package the plan acts on, so three acted-on packages
        /// give 4; ApplyBegin may replace it with a carried-over total.
        /// </summary>
        public int NumberOfSteps { get; private set; }

        /// <summary>
        /// Incremented once per executed package in ExecutePackageBegin and once more in
        /// ApplyComplete before services start.
        /// </summary>
        public int StepNumber { get; private set; }

        public int ExitCode { get; set; }
        public bool IsRestartAllowed { get; set; }

        public event EventHandler ElevationFailed;
        public event EventHandler<ProgressUpdateEventArgs> Progress;
        public event EventHandler<CompleteEventArgs> Complete;

        #endregion

        #region - Private Member Variables -

        private readonly BootstrapperApplication bootstrapperApplication;
        /// <summary>
        /// Holds only the first package that failed or was skipped, because both execute handlers
        /// check for null before assigning; GetStatusMessage reads it to pick the failure text.
        /// </summary>
        private Package failedPackage;
        private readonly Package[] packages;
        private readonly ILog bundleLog;
        /// <summary>
        /// Compared with the free space on the drive holding local application data when caching
        /// fails.
        /// </summary>
        private readonly long bundleInstalledSize;
        /// <summary>
        /// Lets CacheComplete report a download error rather than a corrupt setup.
        /// </summary>
        private bool downloadFailed;
        /// <summary>
        /// Makes ApplyComplete treat the run as failed even when the apply status is non-negative.
        /// </summary>
        private bool planFailed;
        private readonly string bundleName;
        private readonly Version bundleVersion;
        /// <summary>
        /// Counters from an earlier run, handed to the constructor; ApplyBegin restores them only
        /// when they line up with this plan.
        /// </summary>
        private int PreviousNumberOfSteps;
        private int PreviousStepNumber;
        private IServiceManager serviceManager;

        #endregion

        #region - Constructors -

        /// <summary>
        /// Starts a run with no carried-over steps and zero percent complete.
        /// </summary>
        public EngineStatus(BootstrapperApplication bootstrapperApplication, Package[] packages, ILog bundleLog, long bundleInstalledSize, string bundleName, Version bundleVersion, LaunchAction launchAction, IServiceManager serviceManager)
            : this(bootstrapperApplication, packages, bundleLog, bundleInstalledSize, bundleName, bundleVersion, launchAction, 0, 0, 0, serviceManager)
        {
        }

        /// <summary>
        /// Ids of packages planned for any action other than None or Uninstall; passed to
        /// StartServices after success, and while it is empty ViewContainerClosing may unregister
        /// the bundle.
        /// </summary>
        private List<string> plannedPackages = new List<string>();

        /// <summary>
        /// Every handler is hooked before any other field is set; Message starts as the
        /// unknown-exception text so a failure with no more specific cause still reports something.
        /// </summary>
        public EngineStatus(BootstrapperApplication bootstrapperApplication, Package[] packages, ILog bundleLog, long bundleInstalledSize, string bundleName, Version bundleVersion, LaunchAction launchAction, int previousNumberOfSteps, int previousStepNumber, double percentComplete, IServiceManager serviceManager)
        {
            this.bootstrapperApplication = bootstrapperApplication;
            this.bootstrapperApplication.Error += this.BootstrapperApplication_Error;
            this.bootstrapperApplication.PlanPackageComplete += this.BootstrapperApplication_PlanPackageComplete;
            this.bootstrapperApplication.PlanComplete += this.BootstrapperApplication_PlanComplete;
            this.bootstrapperApplication.ExecutePackageBegin += this.BootstrapperApplication_ExecutePackageBegin;
            this.bootstrapperApplication.ExecutePackageComplete += this.BootstrapperApplication_ExecutePackageComplete;
            this.bootstrapperApplication.ExecuteMsiMessage += this.BootstrapperApplication_ExecuteMsiMessage;
            this.bootstrapperApplication.ApplyComplete += this.BootstrapperApplication_ApplyComplete;
            this.bootstrapperApplication.CacheComplete += this.BootstrapperApplication_CacheComplete;
            this.bootstrapperApplication.CacheAcquireComplete += this.BootstrapperApplication_CacheAcquireComplete;
            this.bootstrapperApplication.CachePackageComplete += this.BootstrapperApplication_CachePackageComplete;
            this.bootstrapperApplication.CacheVerifyComplete += this.BootstrapperApplication_CacheVerifyComplete;
            this.bootstrapperApplication.ResolveSource += this.BootstrapperApplication_ResolveSource;
            this.bootstrapperApplication.CacheAcquireBegin += this.BootstrapperApplication_CacheAcquireBegin;
            this.bootstrapperApplication.PlanPackageBegin += this.BootstrapperApplication_PlanPackageBegin;
            this.bootstrapperApplication.ExecuteProgress += this.BootstrapperApplication_ExecuteProgress;
            this.bootstrapperApplication.ApplyBegin += this.BootstrapperApplication_ApplyBegin;

            this.NumberOfSteps = 1;
            this.StepNumber = 0;
            this.Message = Resources.UnknownException;

            this.packages = packages;
            this.bundleLog = bundleLog;
            this.bundleInstalledSize = bundleInstalledSize;

            this.bundleName = bundleName;
            this.bundleVersion = bundleVersion;

            this.serviceManager = serviceManager;

            this.Action = launchAction;
            this.PreviousNumberOfSteps = previousNumberOfSteps;
            this.PreviousStepNumber = previousStepNumber;
            this.PercentComplete = percentComplete;
        }

        /// <summary>
        /// Continues an earlier run's count only when its total exceeds this plan's by exactly the
        /// steps it had already reached. Example: earlier total 5, earlier step 3, this plan's
        /// total 2; 5 - 2 = 3 matches, so the counters become 5 and 3. Otherwise this plan's
        /// counters stay.
        /// </summary>
        private void BootstrapperApplication_ApplyBegin(object sender, ApplyBeginEventArgs e)
        {
            this.bundleLog.LogMessage("PreviousNumberOfSteps: " + this.PreviousNumberOfSteps);
            this.bundleLog.LogMessage("NumberOfSteps: " + this.NumberOfSteps);
            this.bundleLog.LogMessage("PreviousStepNumber: " + this.PreviousStepNumber);

            if (this.PreviousNumberOfSteps > this.NumberOfSteps && this.PreviousNumberOfSteps - this.NumberOfSteps == this.PreviousStepNumber)
            {
                this.NumberOfSteps = this.PreviousNumberOfSteps;
                this.StepNumber = this.PreviousStepNumber;
            }
        }

        private void BootstrapperApplication_ExecuteProgress(object sender, ExecuteProgressEventArgs e)
        {
            this.PercentComplete = e.OverallPercentage;
        }

        /// <summary>
        /// On Modify, asks for every package whose install condition evaluates true to be present;
        /// packages whose condition is false keep the engine's default request. Single throws when
        /// the id matches no package or more than one.
        /// </summary>
        private void BootstrapperApplication_PlanPackageBegin(object sender, PlanPackageBeginEventArgs e)
        {
            if (this.Action == LaunchAction.Modify)
            {
                Package package = this.packages.Single(x => x.Id == e.PackageId);

                if (this.bootstrapperApplication.Engine.EvaluateCondition(package.InstallCondition))
                {
                    e.State = RequestState.Present;
                }
            }
        }

        /// <summary>
        /// Only Download operations announce the package's display name; Single throws when the
        /// acquired id matches no package or more than one.
        /// </summary>
        private void BootstrapperApplication_CacheAcquireBegin(object sender, CacheAcquireBeginEventArgs e)
        {
            if (e.Operation == CacheOperation.Download)
            {
                if (this.Progress != null)
                {
                    this.Progress(this, new ProgressUpdateEventArgs(Resources.Downloading + " " + this.packages.Single(x => x.Id == e.PackageOrContainerId).DisplayName, false));
                }
            }
        }

        /// <summary>
        /// Logs the resolve request and then always answers Download, so the engine is told to
        /// fetch the payload whatever the local source.
        /// </summary>
        private void BootstrapperApplication_ResolveSource(object sender, ResolveSourceEventArgs e)
        {
            this.bundleLog.LogMessage("ResolveSource DownloadSource: " + e.DownloadSource);
            this.bundleLog.LogMessage("ResolveSource LocalSource: " + e.LocalSource);
            this.bundleLog.LogMessage("ResolveSource PackageOrContainerId: " + e.PackageOrContainerId);
            this.bundleLog.LogMessage("ResolveSource PayloadId: " + e.PayloadId);
            this.bundleLog.LogMessage(string.Format("ResolveSource Result: {0}", e.Result));

            e.Result = Result.Download;
        }

        private void BootstrapperApplication_CacheVerifyComplete(object sender, CacheVerifyCompleteEventArgs e)
        {
            this.bundleLog.LogMessage(string.Format("CacheVerifyComplete status: {0}", e.Status));
            this.bundleLog.LogMessage("CacheVerifyComplete result: " + e.Result);
            this.bundleLog.LogMessage("CacheVerifyComplete PackageId: " + e.PackageId);
            this.bundleLog.LogMessage("CacheVerifyComplete PayloadId: " + e.PayloadId);
        }

        private void BootstrapperApplication_CachePackageComplete(object sender, CachePackageCompleteEventArgs e)
        {
            this.bundleLog.LogMessage(string.Format("CachePackageComplete status: {0}", e.Status));
            this.bundleLog.LogMessage("CachePackageComplete result: " + e.Result);
            this.bundleLog.LogMessage("CachePackageComplete PackageId: " + e.PackageId);
        }

        /// <summary>
        /// A negative status marks a download failure only when the package whose id equals the
        /// payload id is downloadable; First throws when no package has that id.
        /// </summary>
        private void BootstrapperApplication_CacheAcquireComplete(object sender, CacheAcquireCompleteEventArgs e)
        {
            this.bundleLog.LogMessage(string.Format("CacheAcquireComplete status: {0}", e.Status));
            this.bundleLog.LogMessage("CacheAcquireComplete result: " + e.Result);
            this.bundleLog.LogMessage("CacheAcquireComplete PackageOrContainerId: " + e.PackageOrContainerId);
            this.bundleLog.LogMessage("CacheAcquireComplete PayloadId: " + e.PayloadId);

            if (e.Status < 0 && this.packages.First(x => x.Id == e.PayloadId).IsDownloadable)
            {
                this.downloadFailed = true;
            }
        }

        /// <summary>
        /// On a negative status, chooses the message in order: low disk, then download failure,
        /// then corrupt setup.
        /// </summary>
        private void BootstrapperApplication_CacheComplete(object sender, CacheCompleteEventArgs e)
        {
            this.bundleLog.LogMessage(string.Format("CacheComplete status: {0}", e.Status));

            if (e.Status < 0)
            {
                // Drives are matched by first letter, so "C:\" matches a local application data
                // path starting with "C"; the disk counts as full when free bytes are at most the
                // installed size.
                if (DriveInfo.GetDrives().Any(x => x.Name[0] == Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)[0] && x.AvailableFreeSpace <= this.bundleInstalledSize))
                {
                    this.Message = Resources.OutOfDiskSpaceException;
                }
                else if (this.downloadFailed)
                {
                    this.Message = Resources.DownloadException;
                }
                else
                {
                    this.Message = Resources.CorruptSetupException;
                }
            }
        }

        /// <summary>
        /// Elevation errors mark the run cancelled, notify listeners and log a cancellation; any
        /// other error is only logged and leaves Message unchanged.
        /// </summary>
        private void BootstrapperApplication_Error(object sender, ErrorEventArgs e)
        {
            if (e.ErrorType == ErrorType.Elevate)
            {
                this.IsCancelled = true;

                if (this.ElevationFailed != null)
                {
                    this.ElevationFailed(this, EventArgs.Empty);
                }

                bundleLog.LogException(new Exception(Resources.UserCancelledElevation));
            }
            else
            {
                bundleLog.LogException(new Exception(e.ErrorMessage));
            }
        }

        /// <summary>
        /// Every package with an execute action other than None adds a step; uninstalls count as
        /// steps but are not recorded for the service start.
        /// </summary>
        private void BootstrapperApplication_PlanPackageComplete(object sender, PlanPackageCompleteEventArgs e)
        {
            if (e.Execute != ActionState.None)
            {
                this.NumberOfSteps++;

                if (e.Execute != ActionState.Uninstall)
                {
                    plannedPackages.Add(e.PackageId);
                }
            }
        }

        /// <summary>
        /// A negative plan status sets the message and planFailed, which ApplyComplete reads to
        /// report failure.
        /// </summary>
        private void BootstrapperApplication_PlanComplete(object sender, PlanCompleteEventArgs e)
        {
            if (e.Status < 0)
            {
                this.Message = Resources.ErrorPlanningPackages;
                this.planFailed = true;
            }
        }

        /// <summary>
        /// Three branches: a cancelled run answers Cancel; a package that will not execute, when no
        /// failure is recorded yet, becomes failedPackage with no step or progress; any other
        /// package advances the step and raises progress.
        /// </summary>
        private void BootstrapperApplication_ExecutePackageBegin(object sender, ExecutePackageBeginEventArgs e)
        {
            if (this.IsCancelled)
            {
                e.Result = Result.Cancel;
                bundleLog.LogException(new Exception(Resources.UserCancelledExecution));
            }
            else if (!e.ShouldExecute && this.failedPackage == null)
            {
                this.failedPackage = this.packages.Single(x => x.Id == e.PackageId);
            }
            else
            {
                this.StepNumber++;
                string message = this.packages.Single(x => x.Id == e.PackageId).DisplayName;

                // DISMHelper is shown by its display name alone; other packages get a verb chosen
                // by the action.
                if (e.PackageId != "DISMHelper")
                {
                    if (this.Action == LaunchAction.Uninstall)
                    {
                        message = Resources.Removing + " " + message;
                    }
                    else if (this.Action == LaunchAction.Repair)
                    {
                        message = Resources.Repairing + " " + message;
                    }
                    else
                    {
                        message = Resources.ApplyingPackage + " " + message;
                    }
                }

                if (this.Progress != null)
                {
                    // The second argument is true only for a package that will not execute but
                    // reached this branch because a failure was already recorded.
                    this.Progress(this, new ProgressUpdateEventArgs(message, !e.ShouldExecute));
                }
            }
        }

        /// <summary>
        /// A non-zero status records only the first failing package and derives Message from it;
        /// later failures do not overwrite it.
        /// </summary>
        private void BootstrapperApplication_ExecutePackageComplete(object sender, ExecutePackageCompleteEventArgs e)
        {
            if (this.IsCancelled)
            {
                e.Result = Result.Cancel;
                bundleLog.LogException(new Exception(Resources.UserCancelledExecution));
            }
            else if (e.Status != 0 && this.failedPackage == null)
            {
                this.failedPackage = this.packages.Single(x => x.Id == e.PackageId);

                bundleLog.LogMessage("Failed Package Id: " + this.failedPackage.Id);
                this.Message = GetStatusMessage(e.Status);
            }
        }

        /// <summary>
        /// While cancelled, each MSI message answers Cancel, so the running package is asked to
        /// stop.
        /// </summary>
        private void BootstrapperApplication_ExecuteMsiMessage(object sender, ExecuteMsiMessageEventArgs e)
        {
            if (this.IsCancelled)
            {
                e.Result = Result.Cancel;
                bundleLog.LogException(new Exception(Resources.UserCancelledExecution));
            }
        }

        /// <summary>
        /// Success needs a non-negative apply status and no planning failure; any restart value
        /// other than required or initiated maps to None.
        /// </summary>
        private void BootstrapperApplication_ApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            this.bundleLog.LogMessage("ApplyCompleteEventArgs e.Restart: " + e.Restart);
            this.bundleLog.LogMessage("ApplyCompleteEventArgs e.Result: " + e.Result);
            this.bundleLog.LogMessage("ApplyCompleteEventArgs e.Status: " + e.Status);

            bool successful = e.Status >= 0 && !this.planFailed;
            RestartRequireState restartRequireState = RestartRequireState.None;

            switch (e.Restart)
            {
                case ApplyRestart.RestartRequired:
                    restartRequireState = RestartRequireState.RestartRequired;
                    break;
                case ApplyRestart.RestartInitiated:
                    restartRequireState = RestartRequireState.RestartInitiated;
                    break;
            }

            // On failure Message keeps what the cache, plan or execute handlers set, and a failed
            // Install also launches UnregisterBundle.
            if (successful)
            {
                if (restartRequireState == RestartRequireState.RestartInitiated)
                {
                    this.Message = Resources.InstallWillContinueAfterRestart;
                }
                else if (this.Action == LaunchAction.Install)
                {
                    this.Message = this.bundleName + " " + Resources.InstalledSuccessfully;
                }
                else if (this.Action == LaunchAction.Uninstall)
                {
                    this.Message = this.bundleName + " " + Resources.UninstalledSuccessfully;
                }
                else if (this.Action == LaunchAction.Repair)
                {
                    this.Message = this.bundleName + " " + Resources.RepairedSuccessfully;
                }
                else if (this.Action == LaunchAction.Modify)
                {
                    this.Message = this.bundleName + " " + Resources.ModifiedSuccessfully;
                }
                else if (this.Action == LaunchAction.Layout)
                {
                    this.Message = this.bundleName + " " + Resources.SetupFilesDownloadedSuccessfully;
                }
                else
                {
                    this.Message = Resources.ExecutionComplete;
                }
            }
            else if (this.Action == LaunchAction.Install)
            {
                this.UnregisterBundle();
            }

            // Restart states take precedence over failure, so a failed apply that needs a restart
            // still reports a restart exit code.
            if (restartRequireState == RestartRequireState.RestartInitiated)
            {
                this.ExitCode = ExitCodes.RESTART_INITIATED;
            }
            else if (restartRequireState == RestartRequireState.RestartRequired)
            {
                this.ExitCode = ExitCodes.RESTART_REQUIRED;
            }
            else if (!successful)
            {
                this.ExitCode = ExitCodes.GENERAL_FAILURE;
            }
            else
            {
                this.ExitCode = ExitCodes.SUCCESS;
            }

            // Services start only after a success with no restart for Install, Repair or Modify,
            // using the packages recorded during planning.
            if (successful && restartRequireState == RestartRequireState.None)
            {
                if (this.Action == LaunchAction.Install || this.Action == LaunchAction.Repair || this.Action == LaunchAction.Modify)
                {
                    this.StepNumber++;
                    if (this.Progress != null)
                    {
                        this.Progress(this, new ProgressUpdateEventArgs("Starting Services", false));
                    }
                    this.serviceManager.StartServices(plannedPackages.ToArray());
                }
            }

            // Raised last so listeners see the final Message, ExitCode and StepNumber.
            if (this.Complete != null)
            {
                this.Complete(this, new CompleteEventArgs(successful, restartRequireState, this.Message));
            }
        }

        /// <summary>
        /// Requires failedPackage to be set. DISMHelper statuses -2 and -3 map to fixed messages.
        /// Otherwise it finds the newest .log file in the bundle log's folder whose path contains
        /// the bundle log's base name and the package id, e.g. base "Setup" and package "MARS"
        /// match "Setup_001_MARS.log", and scans it for known errors. Any exception, including no
        /// matching file, falls through to the generic message naming the package.
        /// </summary>
        private string GetStatusMessage(int statusCode)
        {
            if (this.failedPackage.Id == "DISMHelper" && statusCode == -2)
            {
                return Resources.UnableToDownloadDotNet35;
            }
            else if (this.failedPackage.Id == "DISMHelper" && statusCode == -3)
            {
                return Resources.DismSourcesException;
            }

            try
            {
                string logFileBaseName = this.bundleLog.BundleLog.Name.Replace(".log", string.Empty);

                var logFileInfo = this.bundleLog.BundleLog.Directory
                    .EnumerateFiles()
                    .OrderByDescending(x => x.CreationTime)
                    .First(x => x.Name.EndsWith(".log") && x.FullName.Contains(logFileBaseName) && x.FullName.Contains(this.failedPackage.Id));

                // ReadWrite sharing lets the file open even while another process still has it
                // open for writing.
                using (FileStream fileStream = File.Open(logFileInfo.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    using (StreamReader streamReader = new StreamReader(fileStream))
                    {
                        string line;

                        while ((line = streamReader.ReadLine()) != null)
                        {
                            // The first matching line decides; the out-of-disk check applies to
                            // any package, the endpoint check only to MARS.
                            if (new Regex("Property\\(S\\):\\sOutOfDiskSpace\\s=\\s1").Match(line).Success)
                            {
                                return Resources.OutOfDiskSpaceException;
                            }

                            if (this.failedPackage.Id == "MARS" && new Regex("InstallReports:\\sERROR\\s-\\sThere\\swas\\sno\\sendpoint\\slistening").Match(line).Success)
                            {
                                return Resources.SsrsEndpointException;
                            }
                        }
                    }
                }
            }
            catch
            {
                // Unable to parse the file, perform the default action below.
            }

            return Resources.FailedToExecute + " " + this.failedPackage.DisplayName + ". " + Resources.ViewLogForDetails;
        }

        #endregion

        #region - Public Methods -

        /// <summary>
        /// Unregisters only when the action is still Unknown and no package was planned for a
        /// non-uninstall action.
        /// </summary>
        public void ViewContainerClosing()
        {
            if (this.Action == LaunchAction.Unknown)
            {
                if (!this.plannedPackages.Any())
                {
                    this.UnregisterBundle();
                }
            }
        }

        /// <summary>
        /// Searches the 64-bit and then the 32-bit machine uninstall keys for an entry whose
        /// DisplayName and BundleVersion equal this bundle's, keeping the last match, then runs its
        /// cached executable with "/s /uninstall" without waiting. Exceptions are logged, not
        /// rethrown.
        /// </summary>
        private void UnregisterBundle()
        {
            try
            {
                string bootstrapperApplicationData = string.Empty;

                // Search for the existance of the bundle cache path.
                foreach (RegistryView registryView in new[] { RegistryView.Registry64, RegistryView.Registry32 })
                {
                    RegistryKey uninstallRegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView).OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall");

                    if (uninstallRegistryKey != null)
                    {
                        // Open each sub key to find the bundle
                        foreach (string subKeyName in uninstallRegistryKey.GetSubKeyNames())
                        {
                            RegistryKey subKey = uninstallRegistryKey.OpenSubKey(subKeyName);

                            if (subKey != null && (string)subKey.GetValue("DisplayName") == this.bundleName && (string)subKey.GetValue("BundleVersion") == this.bundleVersion.ToString())
                            {
                                bootstrapperApplicationData = (string)subKey.GetValue("BundleCachePath");
                            }
                        }
                    }
                }

                // When no entry matched, nothing is launched.
                if (!string.IsNullOrEmpty(bootstrapperApplicationData))
                {
                    this.bundleLog.LogMessage("Uninstalling: " + bootstrapperApplicationData);

                    ProcessStartInfo processStartInfo = new ProcessStartInfo(bootstrapperApplicationData, "/s /uninstall")
                    {
                        CreateNoWindow = true,
                        UseShellExecute = false
                    };

                    Process.Start(processStartInfo);
                }
            }
            catch (Exception ex)
            {
                this.bundleLog.LogException(ex);
            }
        }

        /// <summary>
        /// Only sets the flag and message; the engine sees the cancellation at its next
        /// execute-package or MSI message callback.
        /// </summary>
        public void Cancel()
        {
            this.IsCancelled = true;
            this.Message = Resources.UserCancelledExecution;
        }

        #endregion
    }
}
