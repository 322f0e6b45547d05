namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;

    /// <summary>
    /// Indicates data was received that could not be handled.
    /// </summary>
    public class UnexpectedDataException : Exception
    {
        /// <summary>
        /// The data (DataType, bytes, object, etc...) that could not be handled.
        /// </summary>
        public object ProblemData { get; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="data">The data that could not be handled.</param>
        /// <param name="message">Indicates why the data could not be handled.</param>
        public UnexpectedDataException(object data, string message) : base(message)
        {
            // The data may be any object, including null, and is kept as received.
            this.ProblemData = data;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="data">The data that could not be handled.</param>
        /// <param name="inner">The exception that was encountered when the data was handled.</param>
        public UnexpectedDataException(object data, Exception inner) : base("Data was encountered that caused an exception while being handled.", inner)
        {
            // Message is fixed; details of the failure are in the inner exception.
            this.ProblemData = data;
        }
    }
}
