/*
 * Settings a planner reads: inclusion preferences for firmware and wireless firmware images, the
 * multicast transfer stance, and optional overrides for two background device limits.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public class LoadPlannerOptions
    {
        public FilePreference IncludeFirmwareImages { get; set; }

        public FilePreference IncludeWirelessFirmwareImages { get; set; }

        public TransferPreference TransferPreference { get; set; }

        /// <summary>
        /// Null means no override is given.
        /// </summary>
        public int? MulticastMstpManagerBackgroundDeviceLimitOverride { get; set; }

        public int? MulticastMstpSubordinateBackgroundDeviceLimitOverride { get; set; }
    }
}
