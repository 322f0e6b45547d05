using System;

namespace SolreTra.Garvevex.TrendLog
{
    #region Class Doc
    /// <summary>
    /// This class extends SystemException to add Encoding/Decoding
    /// error types.
    /// </summary>
    /// \ingroup TLMClasses
    #endregion
    public class TLMRuntimeException : SystemException
    {
        /// <summary>
        /// Thrown when a reply message is given null members.
        /// </summary>
        public TLMRuntimeException(string message) : base(message)
        {
        }
    }
}
