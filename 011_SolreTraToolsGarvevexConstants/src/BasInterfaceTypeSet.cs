/*
 * Lists interface types as ushort values from 0 (None) to 8; the final member is an alias sharing
 * BacnetMstp's value 1.
 */
using SolreTra.Tools.Garvevex.Constants.Common;

namespace SolreTra.Tools.Garvevex.Constants
{
    public enum BasInterfaceTypeSet : ushort
    {
        None = 0,
        BacnetMstp = 1,
        BacnetIp = 2,
        N2Subordinate = 3,
        ModbusSubordinate = 4,
        Lon = 5,
        BacnetSecureConnect = 6,
        BacnetIpOverExternalLan = 7,
        BacnetScOverExternalLan = 8,

        // Names 005 (and 060) use for members above.
        BASIC_SERIAL_V3_DEF = BacnetMstp
    }
}
