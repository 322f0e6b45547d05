using System;
using System.Security.AccessControl;
using System.Threading;
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class WindowsInstallerNotRunning : LaunchCondition
    {
        public WindowsInstallerNotRunning(ILog log)
            : base(log)
        {
        }

        public override string ExceptionMessage
        {
            get
            {
                return Props.Resources.WindowsIsUpdating;
            }
        }

        /// <summary>
        /// Met when Windows Installer is idle. A missing or disposed mutex counts as idle.
        /// </summary>
        protected override bool DetermineIfConditionIsMet()
        {
            try
            {
                // Try to open the mutex the Windows Installer holds while it is busy.
                Mutex mutex = Mutex.OpenExisting("Global\\_MSIExecute", MutexRights.Synchronize | MutexRights.Modify);

                // If the Windows Installer is currently busy, the wait times out
                // after 500 ms and the call returns 'false'.
                bool message = mutex.WaitOne(500, false);

                // A mutex we acquired must be released on this same thread, or it becomes
                // abandoned for the next owner.
                if (message)
                {
                    // In the off chance the Windows Installer releases the mutex
                    // while we're waiting, release it so we don't abandon it.
                    mutex.ReleaseMutex();
                }
                else
                {
                    log.LogMessage("Windows Installer is busy");
                }

                return message;
            }
            catch (WaitHandleCannotBeOpenedException)
            {
                // Mutex doesn't exist, do nothing.
            }
            catch (ObjectDisposedException)
            {
                // Mutex was disposed between opening it and attempting to wait on it, do nothing.
            }

            return true;
        }
    }
}
