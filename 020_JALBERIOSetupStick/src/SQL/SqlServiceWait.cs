/*
 * Blocks the calling thread until the given service reports Running or 90 seconds pass, then
 * raises Finished with true or false and the service's display name. Only a timeout becomes false;
 * other exceptions from WaitForStatus reach the caller.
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
                sqlService.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0,0,90));
                Finished.Invoke(this, new WaitForSqlServiceEventArgs(true, sqlService.DisplayName));
            }
            catch (System.ServiceProcess.TimeoutException)
            {
                Finished.Invoke(this, new WaitForSqlServiceEventArgs(false, sqlService.DisplayName));
            }
        }
    }
}
