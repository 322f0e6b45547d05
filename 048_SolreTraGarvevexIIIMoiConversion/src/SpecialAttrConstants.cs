/*
 * Holds integer codes and slot positions for encoding structured BACnet values: recipient choices
 * 0 to 2, device and address slots 4 to 8, a 13-slot action-command layout, shed-level choices as
 * bytes, event kinds 0 to 5, and destination slots. The groups reuse the same small numbers, so a
 * value only has meaning within its own group of constants.
 */
namespace SolreTra.GarvevexIII.MoiConversions
{
    internal static class SpecialAttrConstants
    {
        internal const int RECIPIENT_OBJECT_ID = 0;
        internal const int RECIPIENT_ADDRESS = 1;
        internal const int MSTP_RECIPIENT_ADDRESS = 2;

        internal const int INDEX_DEVICE_BACOID = 4;
        internal const int INDEX_NETWORK_NBR = 5;
        internal const int INDEX_IP_ADDRESS = 6;
        internal const int INDEX_UDP_PORT = 7;
        internal const int BACDEVICE_CLASS = 8;

        /// <summary>
        /// The INDEX_AC_ values run from 0 to 12, so they fill all 13 slots. Each _DEFINED slot
        /// sits just before the slot of the same name.
        /// </summary>
        internal const int BACNET_AC_SIZE = 13;
        internal const int INDEX_AC_DEVICE_DEFINED = 0;
        internal const int INDEX_AC_DEVICE = 1;
        internal const int INDEX_AC_OBJECT = 2;
        internal const int INDEX_AC_ATTR = 3;
        internal const int INDEX_AC_INDEX_DEFINED = 4;
        internal const int INDEX_AC_INDEX = 5;
        internal const int INDEX_AC_VALUE = 6;
        internal const int INDEX_AC_PRIORITY_DEFINED = 7;
        internal const int INDEX_AC_PRIORITY = 8;
        internal const int INDEX_AC_DELAY_DEFINED = 9;
        internal const int INDEX_AC_DELAY = 10;
        internal const int INDEX_AC_QUIT_ON_FAILURE = 11;
        internal const int INDEX_AC_WRITE_SUCCESSFUL = 12;

        internal const byte BACNET_SHED_LVL_LEVEL = 0;
        internal const byte BACNET_SHED_LVL_PERCENT = 1;
        internal const byte BACNET_SHED_LVL_AMOUNT = 2;

        internal const int BAC_EVENT_CHANGE_OF_BITSTRING = 0;
        internal const int BAC_EVENT_CHANGE_OF_STATE = 1;
        internal const int BAC_EVENT_CHANGE_OF_VALUE = 2;
        internal const int BAC_EVENT_COMMAND_FAILURE = 3;
        internal const int BAC_EVENT_FLOATING_LIMIT = 4;
        internal const int BAC_EVENT_OUT_OF_RANGE = 5;

        internal const int INDEX_DAYS_OF_WEEK = 0;
        internal const int INDEX_TO_TIME = 2;
        /// <summary>
        /// Every INDEX_ constant in this destination group, 0 to 10, lies below this size of 11.
        /// </summary>
        internal const int BACNET_DESTINATION_SIZE = 11;
        internal const int INDEX_RECIPIENT_CHOICE = 3;
        internal const int INDEX_PROCESS_ID = 8;
        internal const int INDEX_TRANSITIONS = 10;
    }
}
