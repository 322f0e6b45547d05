/*
 * Validation failure keyed by the property name or dotted path it concerns; ResponseModelBase
 * keeps only one result per key.
 */
using System;

namespace JALBERIO.Setup.Stick.Validation
{
    public class FailedResult : IResult
    {
        public string Key
        {
            get; private set;
        }

        public Exception Exception
        {
            get;
            private set;
        }

        public string Message
        {
            get;
            private set;
        }

        public FailedResult(string Key, string Message)
        {
            this.Key = Key;
            this.Message = Message;
        }

        /// <summary>
        /// Copies the exception's message, so Message is filled just as it is in the text-only
        /// constructor.
        /// </summary>
        public FailedResult(string Key, Exception e)
        {
            this.Key = Key;
            this.Exception = e;
            this.Message = e.Message;
        }
    }
}
