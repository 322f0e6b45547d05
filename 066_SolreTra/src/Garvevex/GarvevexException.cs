using System;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex
{
    /// <summary>The base of the Garvevex exceptions: a message and the Status it reports.</summary>
    [Serializable]
    public class GarvevexException : Exception
    {
        public GarvevexException(string message) : base(message)
        {
        }

        public GarvevexException(string message, Status status) : base(message)
        {
            Status = status;
        }

        public GarvevexException(string message, Status status, Exception innerException) : base(message, innerException)
        {
            Status = status;
        }

        public Status Status { get; private set; }
    }
}
