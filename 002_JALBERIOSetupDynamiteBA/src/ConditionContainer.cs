using System.Collections.Generic;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.LaunchConditions;

namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// Contains launch conditions to evaluate depending on what action is being taken.
    /// </summary>
    public class ConditionContainer : IConditionContainer
    {
        #region - Data -

        /// <summary>
        /// Each list holds the checks for one action; a single condition object can sit in several
        /// lists at once, so adding it to one list does not remove it from another.
        /// </summary>
        public List<LaunchCondition> InstallLaunchConditions;
        public List<LaunchCondition> UninstallLaunchConditions;
        public List<LaunchCondition> RepairLaunchConditions;

        private ILog log;

        #endregion - Data -

        /// <summary>
        /// Initializes a new instance of the <see cref="ConditionContainer"/> class.
        /// </summary>
        /// <param name="log">The log to record events to.</param>
        public ConditionContainer(ILog log)
        {
            this.log = log;

            this.InstallLaunchConditions = new List<LaunchCondition>();
            this.UninstallLaunchConditions = new List<LaunchCondition>();
            this.RepairLaunchConditions = new List<LaunchCondition>();
        }

        /// <summary>
        /// Returns an array of launch conditions depending on what action is being taken.
        /// </summary>
        /// <param name="action">The action being taken by the bundle (install, uninstall, repair, etc.).</param>
        public LaunchCondition[] GetLaunchConditions(LaunchAction action)
        {
            // Each call returns a fresh array, so a caller can change it without touching these
            // lists. Any action other than install, uninstall or repair gets an empty array, so it
            // is never blocked by a check.
            switch (action)
            {
                case LaunchAction.Install:
                    return InstallLaunchConditions.ToArray();
                case LaunchAction.Uninstall:
                    return UninstallLaunchConditions.ToArray();
                case LaunchAction.Repair:
                    return RepairLaunchConditions.ToArray();
                default:
                    return new LaunchCondition[] { };
            }
        }
    }
}
