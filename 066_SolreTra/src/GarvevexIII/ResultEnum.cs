using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Result of an operation
    /// </summary>
    [Serializable()]
    public enum ResultEnum
    {
        /// <summary>
        /// The operation succeeded
        /// </summary>
        [System.Xml.Serialization.XmlEnum("ok")]
        Ok = 0,
        /// <summary>
        /// The operation failed
        /// </summary>
        [System.Xml.Serialization.XmlEnum("fail")]
        Fail = 1,
        /// <summary>
        /// The user is not authorized for the operation
        /// </summary>
        [System.Xml.Serialization.XmlEnum("authorization_error")]
        AuthorizationError = 2,
        /// <summary>
        /// The operation is not supported
        /// </summary>
        [System.Xml.Serialization.XmlEnum("unsupported_operation")]
        UnsupportedOperation = 3,
    }
}
