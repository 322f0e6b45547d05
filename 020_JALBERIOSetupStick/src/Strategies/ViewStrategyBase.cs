/*
 * Base class for setup strategies. It connects engine status events to views: progress events
 * update the progress view, completion shows either the finished state or the failure message, and
 * a failed elevation aborts the view container. Execute first has the engine check the launch
 * conditions for an action. If any conditions come back, their messages are shown and logged and
 * nothing else happens. Otherwise an elevated engine locks the container on the progress view.
 * Subclasses supply Load.
 */
using System;
using System.Linq;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.Strategies
{
    public abstract class ViewStrategyBase : IStrategy
    {
        public UI.IViewContainer ViewContainer { get; protected set; }

        public UI.IExceptionView ExceptionView { get; protected set; }

        public UI.IProgressView ProgressView { get; protected set; }

        protected IEngine engine;

        private IConditionContainer conditionContainer;

        public ILog BundleLog { get; protected set; }

        /// <summary>
        /// The lambdas read ViewContainer and ProgressView when an event fires, not when they are
        /// subscribed. Assigning those properties further down therefore works, provided no event
        /// is raised during construction.
        /// </summary>
        public ViewStrategyBase(IEngine engine, UI.IViewContainer viewContainer, UI.IExceptionView exceptionView, UI.IProgressView ProgressView, ILog BundleLog, IConditionContainer conditionContainer)
        {
            this.engine = engine;
            this.conditionContainer = conditionContainer;
            this.engine.Status.ElevationFailed += (o, e) => this.ViewContainer.Abort();
            // Step count, step number and percentage are read from the engine status when the
            // event fires; the message and rollback flag come from the event itself.
            this.engine.Status.Progress += (o, e) => { if (this.ProgressView != null) this.ProgressView.UpdateProgress(this.engine.Status.NumberOfSteps, this.engine.Status.StepNumber, this.engine.Status.PercentComplete, e.Message, e.IsRollback); };
            this.engine.Status.Complete += (o, e) =>
            {
                // A failed completion goes through DisplayException, which unlocks the container
                // itself, so Finished is not called.
                if (!e.Successful)
                {
                    this.DisplayException(new String[] { e.Message });
                    return;
                }

                this.ViewContainer.IsLocked = false;
                if (this.ProgressView != null) this.ProgressView.Finished(e.RestartRequired, e.Message);
            };

            this.ViewContainer = viewContainer;
            this.ExceptionView = exceptionView;
            // Here ProgressView is the constructor parameter; the Cancel handler is attached only
            // when a progress view is passed in.
            if (ProgressView != null)
            {
                this.ProgressView = ProgressView;
                this.ProgressView.Cancel += (o, e) => this.Cancel();
            }

            this.BundleLog = BundleLog;
        }

        public abstract void Load(String[] args = null);

        public void Execute(LaunchAction action)
        {
            var launchConditions = this.engine.Run(this.conditionContainer.GetLaunchConditions(action), action);

            // A non-empty result from Run counts as conditions to report; in that case the
            // container is not locked and the progress view is not shown.
            if (launchConditions.Any())
            {
                this.DisplayException(launchConditions.Select(x => x.ExceptionMessage).ToArray());
                foreach (var launchCondition in launchConditions)
                {
                    this.BundleLog.LogException(new Exception("Failed: " + launchCondition.ExceptionMessage));
                }
                return;
            }

            if (this.engine.Status.IsElevated)
            {
                this.ViewContainer.IsLocked = true;
                this.ViewContainer.SetView(this.ProgressView);
            }
        }

        public void Cancel()
        {
            this.engine.Status.Cancel();
        }

        /// <summary>
        /// Each message is logged before the exception view is shown. The container is unlocked so
        /// the user can leave the exception view.
        /// </summary>
        protected void DisplayException(String[] messages)
        {
            foreach (var message in messages)
            {
                this.BundleLog.LogMessage("Displaying exception: " + message);
            }
            this.ExceptionView.SetMessages(messages);
            this.ViewContainer.IsLocked = false;
            this.ViewContainer.SetView(this.ExceptionView);
        }
    }
}
