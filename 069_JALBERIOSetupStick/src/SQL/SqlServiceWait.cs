/*
 * Blocks the calling thread until the given Windows service reports Running or 90 seconds pass. It
 * then raises Finished with true or false and the service's display name. Exceptions other than
 * the service timeout propagate to the caller.
 */
using System;
using System.ServiceProcess;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlServiceWait
    {
        private ServiceController sqlService;
        public event EventHandler<WaitForSqlServiceEventArgs> Finished;
        public SqlServiceWait(ServiceController sqlService)
        {
            this.sqlService = sqlService;
        }

        public void WaitForSqlService()
        {
            try
            {
                sqlService.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 0, 90));
                Finished(this, new WaitForSqlServiceEventArgs(true, sqlService.DisplayName));
            }
            catch (System.ServiceProcess.TimeoutException)
            {
                Finished(this, new WaitForSqlServiceEventArgs(false, sqlService.DisplayName));
            }
        }
    }
}
