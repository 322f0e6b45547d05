/*
 * Engine status for tests. Its get-only properties are never assigned, so they keep their default
 * values (false, 0 or null), and nothing in this class raises the events.
 */
using System;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class EngineStatusMock : IEngineStatus
    {
        public LaunchAction Action { get; set; }
        public bool IsElevated { get; }
        public int NumberOfSteps { get; }
        public int StepNumber { get; }
        public int ExitCode { get; set; }
        public double PercentComplete { get; }
        public bool IsCancelled { get; }
        public bool IsRestartAllowed { get; set; }
        public String Message { get; }

        public event EventHandler ElevationFailed;
        public event EventHandler<ProgressUpdateEventArgs> Progress;
        public event EventHandler<CompleteEventArgs> Complete;

        /// <summary>
        /// Cancel and ViewContainerClosing throw NotSupportedException, so any code that cancels
        /// through this status fails.
        /// </summary>
        public void Cancel()
        {
            throw new NotSupportedException();
        }

        public void ViewContainerClosing()
        {
            throw new NotSupportedException();
        }
    }
}
