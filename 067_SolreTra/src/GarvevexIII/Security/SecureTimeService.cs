/*
 * Exposes three calls of the TimeService web proxy through the secure protocol base class: the
 * current time stamp, UTC-to-local conversion and local date-time text.
 */
using System;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Security
{
    public sealed class SecureTimeService : SecureWebServiceProtocol
    {
        private readonly TimeService time;

        #region Public Constructors
        /// <summary>
        /// Constructor that creates a SecureWebServiceProtocol instance that communicates with the Garvevex time
        /// web service.
        /// </summary>
        public SecureTimeService() : base(new TimeService())
        {
            // The cast proxy is kept in a readonly field, so this instance keeps the TimeService
            // made in the constructor.
            time = (TimeService)proxyClass;
        }
        #endregion

        #region // Public Web Methods

        public TimeStamp GetCurrentTime()
        {
            // These methods call the proxy directly and never call AddSoapHeader first.
            return time.GetCurrentTime();
        }

        public DateTime ConvertUtcToLocal(string utcTime)
        {
            return time.ConvertUtcToLocal(utcTime);
        }

        public string GetLocalDateTime()
        {
            return time.GetLocalDateTime();
        }
        #endregion
    }
}
