using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Interface for asynchronous primary Trend Log CRUD operations.
    /// </summary>
    [SuppressMessage(
        "Microsoft.Design", "CA1003:UseGenericEventHandlerInstances", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public interface IHistorianDataStore
    {
        /// <summary>
        /// Asynchronously gets the requested samples from the database
        /// </summary>
        /// <param name="sampleRequest">The HistoricalSampleRequest containing all the filtering data</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>The samples as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginGetTrendSamples(
            HistoricalSampleRequest sampleRequest,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to Get Samples
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>The retrieved samples</returns>
        IList<HistoricalSample> EndGetTrendSamples(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously gets the requested point info from the database
        /// </summary>
        /// <param name="fqar">The fully qualified reference</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>The samples as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginGetPointInfo(
            string fqar,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to Get Samples
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>The retrieved sample point info</returns>
        HistorianPointInfo EndGetPointInfo(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously gets the requested point info from the database.
        /// </summary>
        /// <param name="trendPoint">List of Fully qualified reference of a trend point.</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>The samples as an <see cref="IAsyncResult"/>.</returns>
        IAsyncResult BeginGetPointsDetails(
            IList<string> trendPoint,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to Get Samples.
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call.</param>
        /// <returns>The retrieved sample point info</returns>
        IList<HistorianPointInfo> EndGetPointsDetails(IAsyncResult asyncResult);

        /// <summary>
        /// Asynchronously purge the trend logs
        /// </summary>
        /// <param name="historicalDataLicensePeriods">Historical data license periods</param>
        /// <param name="objectsBufferSize">Config parameter buffer sizes for an object</param>
        /// <param name="bufferDurationDays">Log buffer duration</param>
        /// <param name="callback">The asynchronous callback method.</param>
        /// <param name="callerState">Info from Schedule Service.</param>
        /// <returns>Reporting data as an <see cref="IAsyncResult"/></returns>
        IAsyncResult BeginPurgeTrends(
            Dictionary<string, string> historicalDataLicensePeriods,
            Dictionary<string, int> objectsBufferSize,
            int bufferDurationDays,
            AsyncCallback callback,
            object callerState);

        /// <summary>
        /// Retrieves a result from the asynchronous call to purge trend logs
        /// </summary>
        /// <param name="asyncResult">The asynchronous result from Begin call</param>
        /// <returns>True if succeeded else false</returns>
        bool EndPurgeTrends(IAsyncResult asyncResult);
    }
}
