/*
 * Bus modes stored as uint; Indeterminate (0xFF) sits apart from the contiguous values 0 to 4.
 */
namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public enum FieldControllerBusMode : uint
    {
        Wired = 0x00,

        Wireless = 0x01,

        N2Subordinate = 0x02,

        Modbus = 0x03,

        Ethernet = 0x04,

        Indeterminate = 0xFF
    }
}
