namespace SolreTra.Garvevex.SpacesAuthorization
{
    using System;

    /// <summary>
    /// Defines the start and end dates representing a historical data license period
    /// </summary>
    public interface IHistoricalDataLicensePeriodModel
    {
        /// <summary>
        /// Gets the start date/time of the license period
        /// </summary>
        DateTime StartDate { get; }

        /// <summary>
        /// Gets the end date/time of the license period 
        /// Note: Null represents ongoing license period
        /// </summary>
        Nullable<DateTime> EndDate { get; }
    }
}
