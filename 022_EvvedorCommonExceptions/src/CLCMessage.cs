/*
 * Holds a numeric message code with a template and optional parameters, and builds the final text
 * anew on each read of Message.
 */
using System;


namespace Evvedor.Common.Exceptions
{
    [Serializable]
    public class ClcMessage
    {
        public ClcMessage()
        {
        }

        public ClcMessage(int messageCode, string messageTemplate)
        {
            this.MessageCode = messageCode;
            this.MessageTemplate = messageTemplate;
            // With null parameters, Message returns the template unformatted, so braces in it stay
            // as written.
            this.MessageParameters = null;
        }


        public ClcMessage(int messageCode, string messageTemplate, string[] messageParameters)
        {
            this.MessageCode = messageCode;
            this.MessageTemplate = messageTemplate;
            this.MessageParameters = messageParameters;
        }

        public string Message
        {
            get { return GetResolvedMessage(); }
        }

        public int MessageCode { get; set; }

        private string[] MessageParameters { get; set; }
        private string MessageTemplate { get; set; }

        private string GetResolvedMessage()
        {
            // For example, template "Item {0} missing" with parameters ["42"] gives "Item 42
            // missing"; a placeholder index past the array throws FormatException.
            return MessageParameters == null ? MessageTemplate : String.Format(MessageTemplate, MessageParameters);
        }
    }
}
