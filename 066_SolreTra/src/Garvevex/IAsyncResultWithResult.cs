using System;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// This interface extends the IAsyncResult to include a method for setting a result.
    /// </summary>
    public interface IAsyncResultWithResult : IAsyncResult
    {
        /// <summary>
        /// Marks the operation done with its result and records whether it finished on the calling
        /// thread.
        /// </summary>
        void SetAsCompleted(object result, bool completedSynchronously);
    }
}
