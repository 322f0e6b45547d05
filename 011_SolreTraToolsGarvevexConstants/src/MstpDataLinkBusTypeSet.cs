namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Zero is the field controller bus, so an unset bus type reads as that bus.
    /// </summary>
    public enum MstpDataLinkBusTypeSet : ushort
    {
        FieldControllerBus = 0,
        SensorActuatorBus = 1,
    }
}
