using System;
using System.Runtime.Serialization;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>
    /// A single exception class which would be raised for any exception in the Agent code.
    /// Would usually contain a Assert failed message.
    /// </summary>
    [Serializable]
    internal class AgentException : System.ApplicationException, ISerializable
    {
        #region Fields

        /// <summary>
        /// Defaults to Fail for every constructor that takes no status.
        /// </summary>
        private Status status = (Status)(ushort)Status.Fail;
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="AgentException"/> class.
        /// </summary>
        /// <param name="message">Message text</param>
        internal AgentException(string message) : base(message)
        {
            // no code required
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AgentException"/> class.
        /// </summary>
        /// <param name="message">Message text</param>
        /// <param name="innerException">Exception object</param>
        internal AgentException(string message, Exception innerException) : base(message, innerException)
        {
            // no code required
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AgentException"/> class.
        /// </summary>
        /// <param name="info">Serialization info</param>
        /// <param name="context">Streaming context</param>
        protected AgentException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this.status = (Status)(ushort)Status.Fail;
            // Reads the value saved under "status" by GetObjectData; the line before only sets a
            // default.
            this.status = (Status)info.GetUInt16("status");
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AgentException"/> class.
        /// </summary>
        /// <param name="statusIn">status to be set</param>
        /// <param name="exceptionMessage">Message text</param>
        internal AgentException(Status statusIn, string exceptionMessage)
            : base(exceptionMessage)
        {
            this.status = statusIn;
        }

        #region ISerializable Members

        /// <summary>
        /// Method to serialize the current object
        /// </summary>
        /// <param name="info">Serialization info</param>
        /// <param name="context">Streaming context</param>
        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The status is saved before the base data so it survives serialization.
            info.AddValue("status", this.status);
            base.GetObjectData(info, context);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets status
        /// </summary>
        internal Status Status
        {
            get
            {
                return this.status;
            }

            set
            {
                this.status = value;
            }
        }

        #endregion
    }
}
