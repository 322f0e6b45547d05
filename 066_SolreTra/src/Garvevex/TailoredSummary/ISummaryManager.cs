using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Summary Manager Interface
    /// </summary>
    public interface ISummaryManager
    {
        /// <summary>
        /// Begin Describe Tailored Summary
        /// </summary>
        /// <param name="summaryFqr">Summary Fully Qualified Reference</param>
        /// <param name="childFqrList">Collection of child fully qualified references</param>
        /// <param name="userCallback">Callback</param>
        /// <param name="userState">State</param>
        /// <returns>AsyncResult</returns>
        IAsyncResult BeginDescribeTailoredSummary(
            string summaryFqr,
            ICollection<string> childFqrList,
            AsyncCallback userCallback,
            object userState);

        /// <summary>
        /// End Describe Tailored Summary
        /// </summary>
        /// <param name="userContext">Async Immutable state</param>
        /// <returns>Tailored Summary</returns>
        ITailoredSummaryItem EndDescribeTailoredSummary(IAsyncResult userContext);
    }
}
