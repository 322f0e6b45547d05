using System.Collections.Generic;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Command Factory used to create Trend data commands
    /// </summary>
    public interface IHistorianCommandFactory
    {
        /// <summary>
        /// Create the Trend data retrieval command
        /// </summary>
        /// <param name="sampleRequest">The HistoricalSampleRequest</param>
        /// <returns>The Trend data command</returns>
        ICommand<IList<HistoricalSample>> CreateGetTrendSamplesCommand(HistoricalSampleRequest sampleRequest);

        /// <summary>
        /// Creates Point info command
        /// </summary>
        /// <param name="fqar">Fully qualified reference</param>
        /// <returns>Get Trend point info command</returns>
        ICommand<HistorianPointInfo> CreateGetPointInfoCommand(string fqar);

        /// <summary>
        /// Creates Points info command.
        /// </summary>
        /// <param name="trendPoint">List of Fully qualified reference of a trend point.</param>
        /// <returns>Get Trend points info command.</returns>
        ICommand<IList<HistorianPointInfo>> CreateGetPointsDetailsCommand(IList<string> trendPoint);

        /// <summary>
        /// Creates Purge trends command
        /// </summary>
        /// <param name="historicalDataLicensePeriods">Historical data license periods</param>
        /// <param name="objectsBufferSize">Config parameter buffer sizes for an object</param>
        /// <param name="bufferDurationDays">Log buffer duration</param>
        /// <returns>Get Trend point info command</returns>
        ICommand<bool> CreatePurgeTrendsCommand(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> objectsBufferSize, int bufferDurationDays);
    }
}
