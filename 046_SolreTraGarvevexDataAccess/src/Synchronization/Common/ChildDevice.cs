/*
 * Converts one subordinate device between a positional list of eleven entries and a small object
 * holding its MAC address, model name, transfer type and provisioning state. The constructor reads
 * entries by the index constants and falls back to defaults for values that are missing or of the
 * wrong type. ToDataFragment writes the list back in the same index order.
 */
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DeviceData;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    public class ChildDevice
    {
        #region Constructor
        // JALBERIO_MSTP_DEVICE_DATA
        internal const int DEVICE_DATA_NETWORK_NUMBER = 0;
        /// <summary>
        /// These indexes must match the order of the entries built in ToDataFragment.
        /// </summary>
        internal const int DEVICE_DATA_MAC_ADDRESS = 1;
        internal const int DEVICE_DATA_EIOM_OBJECT_IDENTIFIER = 2;
        internal const int DEVICE_DATA_MODEL_NAME = 3;
        internal const int DEVICE_DATA_JALBERIO_SYSTEM_STATUS = 4;
        internal const int DEVICE_DATA_TRANSFER_TO_DEVICE_TYPE = 5;
        internal const int DEVICE_DATA_PROVISIONING_STATE = 6;
        internal const int DEVICE_DATA_BACKGROUND_DOWNLOAD_STATUS = 7;
        internal const int DEVICE_DATA_PROVISIONING_PACKAGE_FILES = 8;
        internal const int DEVICE_DATA_INTERNAL_STATUS_ENUM = 9;
        internal const int DEVICE_DATA_PROGRESS_INDICATOR = 10;

        public ChildDevice(GarvevexList deviceData)
        {
            // The MAC entry is expected to be a uint and anything else gives 0; larger values keep
            // only the low byte, so 300 becomes 44.
            MacAddress = (byte)((deviceData[DEVICE_DATA_MAC_ADDRESS] as uint?) ?? 0);
            ModelName = deviceData[DEVICE_DATA_MODEL_NAME] as string ?? "";
            // An enum entry's ElementId becomes the state; an entry that is missing or not an enum
            // falls back to ProgressIndicator, and the transfer type likewise falls back to
            // CodeAndRadio.
            ProvisioningState = (SubordinateDeviceProvisionerState?) (deviceData[DEVICE_DATA_PROVISIONING_STATE] as GarvevexEnum)?.ElementId ??
                                SubordinateDeviceProvisionerState.ProgressIndicator;
            TransferType = (TransferToDeviceType?) (deviceData[DEVICE_DATA_TRANSFER_TO_DEVICE_TYPE] as GarvevexEnum)?.ElementId ?? TransferToDeviceType.CodeAndRadio;
        }

        internal ChildDevice()
        {
        }

        #endregion

        #region Properties

        public byte MacAddress { get; set; }

        public string ModelName { get; set; }

        public SubordinateDeviceProvisionerState ProvisioningState { get; set; }

        public TransferToDeviceType TransferType { get; set; }

        #endregion

        #region Methods

        internal GarvevexList ToDataFragment()
        {
            // Only the four properties come from the object; the network number is fixed and the
            // other slots get empty strings, an empty list or enum 0, so a round trip keeps just
            // those four fields.
            return new GarvevexList(new object[]
            {
                65000ul,   // network number. these devices are on a 485 network so we hard code to this
                (uint)MacAddress, 
                "", // EIOM object identifier
                ModelName,                      
                new GarvevexEnum(0), // device status
                new GarvevexEnum((ushort)TransferType),  
                new GarvevexEnum((ushort)ProvisioningState),   
                "", // background download status
                new GarvevexList(0), // package files
                new GarvevexEnum(0), // internal status
                "" // progress indicator
            });
        }

        #endregion
    }
}
