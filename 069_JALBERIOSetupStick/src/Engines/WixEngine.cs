/*
 * Adapts a WiX BootstrapperApplication to IEngine and drives an install. The constructor elevates,
 * wraps the engine's variables, loads bundle data and builds the status, resuming step counters
 * after a reboot. Run checks launch conditions and starts planning, and the PlanComplete handler
 * then applies unless cancelled. ApplyComplete saves progress when a restart was initiated;
 * ApplyComplete, Shutdown and failed launch conditions each request the custom HTML log, which
 * only the first request writes. Dispose quits the engine with the status exit code.
 */
using JALBERIO.Setup.Stick.Engines.Variables;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;

namespace JALBERIO.Setup.Stick.Engines
{
    public class WixEngine : IEngine, IDisposable
    {
        private ILog bundleLog;
        private IEnvironment bundleEnv;

        public BootstrapperApplication BootstrapperApplication { get; private set; }
        public IBundle Bundle { get; private set; }
        public DirectoryInfo DefaultInstallLocation { get; private set; }
        public IEngineStatus Status { get; private set; }
        public IBootstrapperStrings BootstrapperStrings { get; private set; }
        public IVariables<string> StringVariables { get; private set; }
        public IVariables<System.Security.SecureString> SecureStringVariables { get; private set; }
        public IVariables<long> NumericVariables { get; private set; }
        public IVariables<Version> VersionVariables { get; private set; }

        public WixEngine(BootstrapperApplication BootstrapperApplication, BootstrapperApplicationData data, ILog bundleLog, LaunchAction launchAction, IServiceManager serviceManager)
        {
            this.bundleLog = bundleLog;

            this.BootstrapperApplication = BootstrapperApplication;
            this.BootstrapperApplication.PlanComplete += BootstrapperApplication_PlanComplete;
            this.BootstrapperApplication.Engine.Elevate(IntPtr.Zero);

            this.bundleEnv = new JALBERIO.Setup.Stick.CurrentEnvironment(this.bundleLog, this);

            this.StringVariables = new Variables.StringVariables(BootstrapperApplication.Engine.StringVariables, this.bundleLog);
            this.SecureStringVariables = new Variables.SecureStringVariables(BootstrapperApplication.Engine.SecureStringVariables, this.bundleLog);
            this.NumericVariables = new Variables.NumericVariables(BootstrapperApplication.Engine.NumericVariables, this.bundleLog);
            this.VersionVariables = new Variables.VersionVariables(BootstrapperApplication.Engine.VersionVariables, this.bundleLog);

            data.LoadBundle();
            // Throws through the string wrapper if WixBundleName or WixBundleVersion is undefined;
            // a version string that Version cannot parse also throws.
            this.Bundle = new Bundle(this.StringVariables["WixBundleName"], new Version(this.StringVariables["WixBundleVersion"]), data.Packages.ToArray());

            // Progress counters are restored only when resuming from a reboot and all three saved
            // values exist; otherwise the status starts fresh.
            if (this.BootstrapperApplication.Command.Resume == ResumeType.Reboot && this.NumericVariables.Contains("NumberOfSteps") && this.NumericVariables.Contains("StepNumber") && this.NumericVariables.Contains("PercentComplete"))
                this.Status = new EngineStatus(this.BootstrapperApplication, this.Bundle.Packages, this.bundleLog, this.Bundle.TotalInstalledSize, this.Bundle.Name, this.Bundle.Version, launchAction, (int)NumericVariables["NumberOfSteps"], (int)NumericVariables["StepNumber"], (double)NumericVariables["PercentComplete"], serviceManager);
            else
                this.Status = new EngineStatus(this.BootstrapperApplication, this.Bundle.Packages, this.bundleLog, this.Bundle.TotalInstalledSize, this.Bundle.Name, this.Bundle.Version, launchAction, serviceManager);

            // PDIR is optional, and without it DefaultInstallLocation stays null; FormatString
            // expands '[PDIR]' to the variable's current value.
            if (this.StringVariables.Contains("PDIR"))
            {
                this.DefaultInstallLocation = new DirectoryInfo(this.BootstrapperApplication.Engine.FormatString("[PDIR]"));
                this.bundleLog.LogProperty(this, x => x.DefaultInstallLocation.FullName);
            }

            this.BootstrapperApplication.ApplyComplete += BootstrapperApplication_ApplyComplete;
            this.BootstrapperApplication.Shutdown += BootstrapperApplication_Shutdown;

            this.BootstrapperStrings = new BootstrapperStrings(bundleLog);
        }

        /// <summary>
        /// Sets the package to disabled if it can find the given id as a numeric variable
        /// </summary>
        public void DisablePackage(string id)
        {
            // Uses the engine's variables directly rather than the wrapper, so an id with no
            // numeric variable is skipped silently instead of being logged and thrown.
            if (this.BootstrapperApplication.Engine.NumericVariables.Contains(id))
            {
                this.BootstrapperApplication.Engine.NumericVariables[id] = 0;
                this.bundleLog.LogMessage(id + " package disabled");
            }
        }

        /// <summary>
        /// Sets the package to enabled if it can find the given id as a numeric variable
        /// </summary>
        public void EnablePackage(string id)
        {
            if (this.BootstrapperApplication.Engine.NumericVariables.Contains(id))
            {
                this.BootstrapperApplication.Engine.NumericVariables[id] = 1;
                this.bundleLog.LogMessage(id + " package enabled");
            }
        }

        public LaunchCondition[] Run(LaunchCondition[] launchConditions, LaunchAction action)
        {
            // Every condition is evaluated and each failure is logged; the array returned is empty
            // when all pass.
            LaunchCondition[] failedConditions = launchConditions.Where(x => !x.IsConditionMet()).ToArray();
            foreach (var condition in failedConditions)
                this.bundleLog.LogException(new Exception("Failed: " + condition.ExceptionMessage));

            if (failedConditions.Any())
            {
                this.Status.ExitCode = ExitCodes.LAUNCHCONDITION_FAILURE;

                CustomLog.CustomLog.CreateCustomLog(this.bundleLog, this.Bundle.Packages, this.bundleEnv, this.Bundle.Name);

                // Without a full UI the engine quits at once with the launch-condition exit code;
                // with one it keeps running.
                if (this.BootstrapperApplication.Command.Display != Display.Full)
                    this.Dispose();
            }
            else
            {
                // Planning starts only when elevated and given a known action; otherwise nothing
                // is planned and the caller gets the empty array.
                if (this.Status.IsElevated && action != LaunchAction.Unknown)
                {
                    this.Status.Action = action;
                    this.BootstrapperApplication.Engine.Plan(action);
                }
            }

            return failedConditions;
        }

        private void BootstrapperApplication_PlanComplete(object sender, PlanCompleteEventArgs e)
        {
            // Apply follows every completed plan unless the status is cancelled.
            if (!this.Status.IsCancelled)
            {
                this.BootstrapperApplication.Engine.Apply(IntPtr.Zero);
            }
        }

        private void BootstrapperApplication_ApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            // Before a reboot the progress is stored in numeric variables so the constructor can
            // restore it on resume; the cast to long drops any fractional part of PercentComplete.
            if (e.Restart == ApplyRestart.RestartInitiated)
            {
                this.NumericVariables["NumberOfSteps"] = this.Status.NumberOfSteps;
                this.NumericVariables["StepNumber"] = this.Status.StepNumber;
                this.NumericVariables["PercentComplete"] = (long)this.Status.PercentComplete;
            }

            // Only the first custom-log request writes the report, so one made here is not
            // rewritten at shutdown.
            CustomLog.CustomLog.CreateCustomLog(this.bundleLog, this.Bundle.Packages, this.bundleEnv, this.Bundle.Name);
        }

        private void BootstrapperApplication_Shutdown(object sender, ShutdownEventArgs e)
        {
            if (this.Status.IsRestartAllowed)
                e.Result = Result.Restart;
            CustomLog.CustomLog.CreateCustomLog(this.bundleLog, this.Bundle.Packages, this.bundleEnv, this.Bundle.Name);
        }

        public void Dispose()
        {
            // Hands Status.ExitCode to the engine, e.g. LAUNCHCONDITION_FAILURE after failed
            // conditions in Run.
            this.BootstrapperApplication.Engine.Quit(this.Status.ExitCode);
        }

        public bool EvaluateCondition(string condition)
        {
            return this.BootstrapperApplication.Engine.EvaluateCondition(condition);
        }
    }
}
