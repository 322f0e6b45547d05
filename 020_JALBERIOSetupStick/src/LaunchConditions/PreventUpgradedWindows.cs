/*
 * Treats an existing ".old" copy of the Windows folder as a sign of an in-place upgrade and fails
 * in that case.
 */
using System;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventUpgradedWindows : LaunchCondition
    {
        public PreventUpgradedWindows(ILog log)
            : base(log)
        {

        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.UpgradedWindowsNotSupported; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The suffix is appended to the path string, so C:\Windows becomes C:\Windows.old, a
            // sibling folder rather than a child.
            if (System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows) + ".old"))
            {
                log.LogMessage("An upgraded Windows operating system was detected.");
                return false;
            }
            else
            {
                log.LogMessage("An upgraded Windows operating system was not detected.");
            }

            return true;
        }
    }
}
