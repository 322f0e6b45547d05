namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>The bus a device sits on.</summary>
    public enum BusType
    {
        Unknown = 0,
        FCBus,
        FC = FCBus,
        SABus,
        SensorActuatorBus = SABus,
    }
}
