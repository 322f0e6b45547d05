/*
 * Event data for one progress message, with a flag that tells whether it was raised during
 * rollback rather than forward progress.
 */
using System;

namespace JALBERIO.Setup.Stick
{
    public class ProgressUpdateEventArgs : EventArgs
    {
        public ProgressUpdateEventArgs(string message, bool isRollback)
        {
            Message = message;
            IsRollback = isRollback;
        }

        public string Message
        {
            get; private set;
        }

        public bool IsRollback
        {
            get;
            private set;
        }
    }
}
