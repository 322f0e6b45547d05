/*
 * Carries one text message with an event. The message is set at construction and is read-only
 * through Message.
 */
using System;

namespace PackageImporter
{
    [Serializable()]
    public class MessageEventArgs : EventArgs
    {
        private string message;

        public MessageEventArgs(string message)
        {
            this.message = message;
        }

        public string Message
        {
            get
            {
                return this.message;
            }
        }
    }
}
