using System;
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Describes the capabilities of a specific Download Manager service shared
    /// by a field supervisor. Because more than one field supervisor can share a
    /// particular Download Manager service, a single field supervisor can have one
    /// or more associated capabilities objects if the shared Download Manager
    /// services are discovered by devices behind multiple field supervisors.
    /// </summary>
    public class DownloadManagerCapabilities
    {
        /// <summary>
        /// Creates an instance of this class tied to the GarvevexObjectReference for the Download Manager device
        /// </summary>
        /// <param name="reference"></param>
        public DownloadManagerCapabilities(GarvevexObjectReference reference)
        {
            // A capabilities object is meaningless without the device it describes, so a null
            // reference fails here instead of later in ToString or lookups.
            Reference = reference ?? throw new ArgumentNullException(nameof(reference));
        }

        /// <summary>Returns the object reference for the Download Manager device</summary>
        public GarvevexObjectReference Reference { get; }

        /// <summary>When <c>true</c>, this Download Manager device supports the Background Download Job flag.</summary>
        public bool MulticastMstpBackgroundDownload { get; set; }

        /// <summary>
        /// When <c>true</c>, this Download Manager device supports the Background Download Job flag
        /// for Subordinate devices on MS/TP trunks.
        /// </summary>
        public bool MulticastMstpSubordinateBackgroundDownload { get; set; }

        /// <summary>
        /// For this Download Manager device the maximum number of devices that can be loaded using
        /// the UpdateRemoteDeviceFirmwareMulticast service with the Background Download Job flag.
        /// </summary>
        public int? MulticastMstpManagerBackgroundDeviceLimit { get; set; }

        /// <summary>
        /// For this Download Manager device the maximum number of Router-Modules that can
        /// be loaded using the UpdateRemoteDeviceFirmwareMulticast service with the Background
        /// Download Job flag.
        /// </summary>
        public int? MulticastMstpSubordinateBackgroundDeviceLimit { get; set; }

        /// <inheritdoc/>
        public override string ToString()
        {
            // Only the background flag is printed; the subordinate flag and the two device limits
            // are left out, so log lines from two objects can match while their limits differ.
            return $"{Reference}:{nameof(MulticastMstpBackgroundDownload)}={MulticastMstpBackgroundDownload}";
        }
    }
}
