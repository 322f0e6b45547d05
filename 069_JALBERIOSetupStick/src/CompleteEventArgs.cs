/*
 * Event data for the end of a setup run: whether it succeeded, whether and how a restart is
 * needed, and a message. All three are fixed at construction and read-only afterwards.
 */
using System;

namespace JALBERIO.Setup.Stick
{
    public class CompleteEventArgs : EventArgs
    {
        public CompleteEventArgs(bool Successful, RestartRequireState RestartRequired, string Message)
        {
            this.Successful = Successful;
            this.RestartRequired = RestartRequired;
            this.Message = Message;
        }

        public bool Successful
        {
            get;
            private set;
        }

        public string Message
        {
            get;
            private set;
        }

        public RestartRequireState RestartRequired
        {
            get; private set;
        }
    }
}
