/*
 * Enum values for data link error codes, each carrying Description text for display, and the bus
 * types of an Mstp data link.
 */
using System.ComponentModel;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    /// <summary>
    /// Codes are set explicitly and have gaps, so a code is matched by number, not position; any
    /// new member needs its own value.
    /// </summary>
    public enum DataLinkErrorCode
    {
        [Description("All clear")]
        None = 0,
        [Description("Configuration fault")]
        ConfigurationFault = 14,
        [Description("The device must be disabled (and the errant subnet, switch, or cable resolved) before data will flow")]
        Disconnected = 15,
        [Description("No router to the network")]
        NoRouter = 20,
        [Description("No Bbmd to the network")]
        NoBbmd = 21
    }

    public enum MstpDataLinkBusType
    {
        FieldController = 0,
        SensorActuator = 1
    }
}
