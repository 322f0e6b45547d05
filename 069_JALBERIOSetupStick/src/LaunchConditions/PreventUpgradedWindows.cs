/*
 * Launch condition that fails when a folder named after the Windows directory with ".old" appended
 * exists, and logs which case was found.
 */
using System;
using System.IO;
using Props = JALBERIO.Setup.Stick.Properties;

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
            get
            {
                return Props.Resources.UpgradedWindowsNotSupported;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The suffix is a plain string append, so a Windows folder of C:\Windows is checked as
            // C:\Windows.old. Only the folder's existence is tested; its contents are not read.
            if (Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows) + ".old"))
            {
                log.LogMessage("An upgraded Windows operating system was detected.");
                return false;
            }

            log.LogMessage("An upgraded Windows operating system was not detected.");
            return true;
        }
    }
}
