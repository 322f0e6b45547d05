using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.Reporting
{
    /// <summary>
    /// Interface for primary Reporting asynchronous CRUD operations
    /// </summary>
    public interface IReportingDataStore
    {
        /// <summary>
        /// Retrieve reporting settings
        /// </summary>
        /// <param name="reportingSettingKeys">Reporting setting keys</param>
        /// <param name="callback">Callback delegate</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>Result as a IAsyncResult</returns>
        IAsyncResult BeginGetReportingSettings(List<string> reportingSettingKeys, AsyncCallback callback, object callerState);

        /// <summary>
        /// End the get reporting settings request
        /// </summary>
        /// <param name="asyncResult">Result to end</param>
        /// <returns>Reporting Setting Key/Value pairs</returns>
        Dictionary<string, string> EndGetReportingSettings(IAsyncResult asyncResult);

        /// <summary>
        /// Set Reporting Settings
        /// </summary>
        /// <param name="reportingSettingKey">Reporting setting key</param>
        /// <param name="reportingSettingValue">Reporting setting value</param>
        /// <param name="callback">Callback delegate</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>Result as an IAsyncResult</returns>
        IAsyncResult BeginSetReportingSettings(string reportingSettingKey, string reportingSettingValue, AsyncCallback callback, object callerState);

        /// <summary>
        /// End the set reporting settings request
        /// </summary>
        /// <param name="asyncResult">Result to end</param>
        /// <returns>True if saved successfully</returns>
        bool EndSetReportingSettings(IAsyncResult asyncResult);

        /// <summary>
        /// Purge Reporting data
        /// </summary>
        /// <param name="historicalDataLicensePeriods">Historical data license periods</param>
        /// <param name="objectsBufferSize">Dictionary of logging buffer sizes(device or builtin) for purging records based on buffer</param>
        /// <param name="bufferDurationDays">Buffer duration in days</param>
        /// <param name="callback">Callback delegate</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>Result as an IAsyncResult</returns>
        IAsyncResult BeginPurgeReportingData(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> objectsBufferSize, int bufferDurationDays, AsyncCallback callback, object callerState);

        /// <summary>
        /// End the purge reporting data request
        /// </summary>
        /// <param name="asyncResult">Result to end</param>
        /// <returns>True if purge run successfully</returns>
        bool EndPurgeReportingData(IAsyncResult asyncResult);
    }
}
