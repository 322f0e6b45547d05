namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Zero is the field controller bus, so an unset bus type reads as that bus.
    /// </summary>
    public enum MstpDataLinkBusTypeSet : ushort
    {
        FieldControllerBus = 0,
        SensorActuatorBus = 1,

        // Names 005 (and 060) use for members above. Ieb is assigned.
        Input = SensorActuatorBus,
        MasterSlave = SensorActuatorBus,
        SensorActuator = SensorActuatorBus,
        FieldControllerMstpDataLink = FieldControllerBus,
        Ieb = 2
    }
}
