namespace SolreTra.Garvevex.SpacesAuthorization
{
    /// <summary>An explicit authorization of a user for a space (ISpacesAuthorizationDataStore).</summary>
    public class SpacesAuthorization
    {
    }

    /// <summary>A licensed period of historical data (ISpacesAuthorizationDataStore).</summary>
    public class HistoricalDataLicensePeriodModel
    {
    }
}
