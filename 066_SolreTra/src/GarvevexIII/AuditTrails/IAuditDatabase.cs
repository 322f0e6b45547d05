using System;
using System.Collections.Generic;
using SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView;

namespace SolreTra.GarvevexIII.AuditTrails
{
    /// <summary>
    /// Interface for asynchronous Audit Trail database operations.
    /// </summary>
    public interface IAuditDatabase
    {
        /// <summary>
        /// Asynchronously gets the audits matching the filter
        /// </summary>
        /// <param name="auditFilter">Audit filter</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>The audits as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginAudits(AuditFilter auditFilter, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves the audits
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>The audits</returns>
        IList<AuditViewListItem> EndAudits(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously gets the months that hold audits
        /// </summary>
        /// <param name="auditMonthFilter">Audit month filter</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>The months as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginGetAuditsMonth(AuditMonthFilter auditMonthFilter, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves the months that hold audits
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>The months</returns>
        IList<SolreTra.Garvevex.MonthYear> EndGetAuditsMonth(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously gets the annotations of several audits
        /// </summary>
        /// <param name="auditIdList">Audit ids</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>The annotations as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginGetAnnotationsForMultiple(List<int> auditIdList, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves the annotations of several audits
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>The annotations</returns>
        IList<Annotation> EndGetAnnotationsForMultiple(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously purges the audits
        /// </summary>
        /// <param name="historicalDataLicensePeriods">Historical data license periods</param>
        /// <param name="devicesBufferSize">Buffer sizes of the devices</param>
        /// <param name="bufferDurationDays">Buffer duration in days</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>Result as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginPurgeAudits(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> devicesBufferSize, int bufferDurationDays, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to purge audits
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>True if succeeded else false</returns>
        bool EndPurgeAudits(IAsyncResult asyncResult);
    }
}
