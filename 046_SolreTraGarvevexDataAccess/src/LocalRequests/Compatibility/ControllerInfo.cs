namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    using SolreTra.Garvevex.DataAccess.DataTypes;

    /// <summary>
    ///  Class to represent Garvevex ControllerInfo.
    /// </summary>
    public class ControllerInfo
    {
        /// <summary>
        /// Defines the hardcoded controllerModelNameSetID defined in constants.dll. We are avoiding the dependency here due to CTQ issues. 
        /// </summary>
        private const int FieldControllerModelNameSetId = 425;

        /// <summary>
        /// Location of the product name in the garvevexList.
        /// </summary>
        private const int DeviceNameIndex = 0;

        /// <summary>
        /// Location of the model in the garvevexList.
        /// </summary>
        private const int ModelIndex = 2;

        /// <summary>
        /// Location of the firmware version in the garvevexList.
        /// </summary>
        private const int FirmwareVersionIndex = 3;

        /// <summary>
        /// initializes the controller Info.
        /// </summary>
        /// <param name="garvevexList">raw controller garvevexList.</param>
        internal ControllerInfo(GarvevexList garvevexList)
        {
            GarvevexList = garvevexList;
            // Only indexes 0, 2 and 3 are read and the rest are ignored. A shorter list leaves the
            // missing properties null.
            for (int i = 0; i < garvevexList.Count; i++)
            {
                object entry = garvevexList[i];
                switch (i)
                {
                    case DeviceNameIndex:
                        // These direct casts throw InvalidCastException if the entry at that
                        // position has a different type. The order fixed by the raw
                        // controller-info response is what keeps these casts valid.
                        this.DeviceName = (string)entry;
                        break;
                    case ModelIndex:
                        this.Model = (CustomSerializableGarvevexEnum)entry;
                        // A model with no set id is given the field controller model name set, so
                        // it can still be resolved to a name.
                        if (this.Model.SetIdString == null)
                        {
                            this.Model.SetId = ControllerInfo.FieldControllerModelNameSetId;
                        }

                        break;
                    case FirmwareVersionIndex:
                        this.FirmwareVersion = (string)entry;
                        break;
                }
            }
        }

        /// <summary>
        /// Gets or sets the ControllerInfo device name.
        /// </summary>
        internal string DeviceName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the ControllerInfo model enum.
        /// </summary>
        internal CustomSerializableGarvevexEnum Model
        {
            get;
            set;
        }

        /// <summary>
        ///  Gets or sets the firmware version.
        /// </summary>
        internal string FirmwareVersion
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a value indicating whether a firmware version is assigned to this controller info.
        /// </summary>
        internal bool HasFirmwareVersion
        {
            get
            {
                return !string.IsNullOrEmpty(this.FirmwareVersion);
            }
        }

        /// <summary>
        /// Gets controller info meta data.
        /// </summary>
        internal GarvevexList GarvevexList
        {
            get;
            private set;
        }
    }
}
