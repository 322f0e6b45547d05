/*
 * Six kinds of network port, as ushort codes 0 through 5 with no aliases.
 */
namespace SolreTra.Tools.Garvevex.Constants
{
    public enum JalberioNetworkPortTypeSet : ushort
    {
        MstpFieldControllerBusPort = 0,
        MstpSensorActuatorBusPort = 1,
        MstpFieldControllerIntegrationPort = 2,
        EthernetIpPort = 3,
        BacnetIpIntegrationPort = 4,
        BacnetSecureConnectPort = 5,
    }
}
