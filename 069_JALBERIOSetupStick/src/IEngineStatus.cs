/*
 * Progress and outcome state of a running setup: step counts, percent complete, message and exit
 * code. Cancel stops the run, and events fire on progress, on completion and on failed elevation.
 * Action, ExitCode and IsRestartAllowed are settable by callers.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

namespace JALBERIO.Setup.Stick
{
    public interface IEngineStatus
    {
        LaunchAction Action { get; set; }
        bool IsElevated { get; }
        int NumberOfSteps { get; }
        int StepNumber { get; }
        int ExitCode { get; set; }
        double PercentComplete { get; }
        bool IsCancelled { get; }
        bool IsRestartAllowed { get; set; }
        string Message { get; }
        void Cancel();
        void ViewContainerClosing();

        event EventHandler ElevationFailed;
        event EventHandler<ProgressUpdateEventArgs> Progress;
        event EventHandler<CompleteEventArgs> Complete;
    }
}
