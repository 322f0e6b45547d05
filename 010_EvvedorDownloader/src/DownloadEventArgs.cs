/*
 * Carries the product name, version, display name and package URL for one download request; the
 * attributes mark which values DownloadHelper.IsValid checks, so the display name and handler flag
 * may stay empty.
 */
using System.ComponentModel.DataAnnotations;

namespace Evvedor.Downloader
{
    public class DownloadEventArgs
    {
        [Required(ErrorMessage = "Missing base product name")]
        public string BaseProductName { get; set; }

        [Required(ErrorMessage = "Missing base product version")]
        public string BaseProductVersion { get; set; }

        public string BaseProductDisplayName { get; set; }

        [Required(ErrorMessage = "Missing download URL")]
        [Url(ErrorMessage = "Invalid package cdn url")]
        public string PackageCdnUrl { get; set; }

        public bool IsEventHandlerAttached { get; set; }
    }
}
