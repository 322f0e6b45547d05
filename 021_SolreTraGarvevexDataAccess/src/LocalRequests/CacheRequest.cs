using System;
using SolreTra.Garvevex.DataAccess.RequestManagement;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Cache Request class
    /// </summary>
    public class CacheRequest : SimpleLocalRequest
    {
        /// <summary>
        /// Execute one-way.
        /// </summary>
        protected override void Execute()
        {
            // Every call throws, so callers have to handle NotSupportedException.
            throw new NotSupportedException("Cache requests are not supported in this device.");
        }
    }
}
