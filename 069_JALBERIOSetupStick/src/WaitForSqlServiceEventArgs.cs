/*
 * Event data that reports whether waiting for a SQL Server service ended successfully, with the
 * service's display name for messages; both are fixed at construction.
 */
using System;

namespace JALBERIO.Setup.Stick
{
    public class WaitForSqlServiceEventArgs : EventArgs
    {
        public WaitForSqlServiceEventArgs(bool Successful, string ServiceDisplayName)
        {
            this.Successful = Successful;
            this.ServiceDisplayName = ServiceDisplayName;
        }

        public bool Successful
        {
            get;
            private set;
        }

        public string ServiceDisplayName
        {
            get;
            private set;
        }
    }
}
