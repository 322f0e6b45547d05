namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;

    /// <summary>
    /// Some property on an object at the network layer could not written
    /// </summary>
    public class WriteFailedException : Exception
    {
        /// <summary>
        /// The entire transaction containing the write request, if known.
        /// </summary>
        public Requests.WritePropertyMultiple Request { get; }

        /// <summary>
        /// The object on which the operation failed.
        /// </summary>
        public GarvevexReference FailedObject { get; }

        /// <summary>
        /// The property on the object that could not be changed.
        /// </summary>
        public uint FailedProperty { get; }

        /// <summary>
        /// The index of the value on the property that could not be changed.
        /// </summary>
        public uint FailedIndex { get; }

        /// <summary>
        /// Network level error code detailing the error encountered
        /// </summary>
        public uint ErrorCode { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        /// <param name="failedObject">The target object on which the operation could not occur.</param>
        /// <param name="failedProperty">The property on the object which could not be changed.</param>
        /// <param name="failedIndex">The index of the value on the property which could not be changed.</param>
        public WriteFailedException(uint errorCode, GarvevexReference failedObject, uint failedProperty, uint failedIndex, Requests.WritePropertyMultiple request=null) : base(string.Format(
            "The write failed ('{0}:{1}[{2}] code {3})",
            failedObject,
            failedProperty,
            failedIndex,
            errorCode
        ))
        {
            // The request defaults to null when the transaction is not known.
            this.Request = request;
            // The message shows object, property, index and code, for example object:85[0] code
            // 431.
            this.ErrorCode = errorCode;
            this.FailedObject = failedObject;
            this.FailedProperty = failedProperty;
            this.FailedIndex = failedIndex;
        }
    }
}
