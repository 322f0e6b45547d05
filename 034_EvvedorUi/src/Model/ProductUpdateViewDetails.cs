/*
 * Carries one product update and the live state of its download for the Updates tab. Descriptive
 * values are plain properties that do not notify. The four download values and the marketing HTML
 * go through ModelBase.SetProperty, so a download running after binding can push its progress,
 * time left and size to the view. PreviousAvailableVersionsForDownload nests older versions as
 * items of this same type, each with its own download state.
 */
namespace Evvedor.Ui.Model
{
    using System.Collections.ObjectModel;
    using Evvedor.Ui.ExternalInterface.Updates.Models;

    /// <summary>
    /// One product update of the Updates tab, with the state of its download.
    /// </summary>
    public class ProductUpdateViewDetails : ModelBase
    {
        /// <summary>
        /// Backing fields of the notifying properties. Write through the properties, not these
        /// fields, or the view is not told of the change.
        /// </summary>
        private DownloadStatus downloadStatus;
        private double downloadProgress;
        private string downloadTimeLeft;
        private string downloadedFileSize;
        private string htmlFlowDocument;

        public string ProductName { get; set; }

        public string ProductDisplayName { get; set; }

        public string ProductVersion { get; set; }

        public string ReleaseDate { get; set; }

        public string ReleaseNoteUrl { get; set; }

        public string MarketingUrl { get; set; }

        public string PackageCdnUrl { get; set; }

        public string DownloadLocation { get; set; }

        public string DownloadFileSize { get; set; }

        /// <summary>
        /// An expiry held as a number, not as a DateTime.
        /// </summary>
        public double DownloadUrlExpiryDateTime { get; set; }

        public bool IsLicenseRequired { get; set; }

        public bool IsProductEOL { get; set; }

        public bool IsProductInstalled { get; set; }

        public bool IsInstalledProdDiscontinue { get; set; }

        public bool IsProductUpToDate { get; set; }

        public string InstalledProductVersion { get; set; }

        public string InstalledProductReleaseOn { get; set; }

        public bool IsEventHandlerAttached { get; set; }

        public ObservableCollection<FeatureNameVersion> FeatureNameVersions { get; set; }

        public ObservableCollection<ProductUpdateViewDetails> PreviousAvailableVersionsForDownload { get; set; }

        /// <summary>
        /// The bound view is told on each change of status, so download buttons and their tooltips
        /// can follow it.
        /// </summary>
        public DownloadStatus DownloadStatus
        {
            get => this.downloadStatus;
            set => this.SetProperty(ref this.downloadStatus, value, nameof(this.DownloadStatus));
        }

        /// <summary>
        /// Set on each progress report, and each set raises PropertyChanged even for an equal
        /// value.
        /// </summary>
        public double DownloadProgress
        {
            get => this.downloadProgress;
            set => this.SetProperty(ref this.downloadProgress, value, nameof(this.DownloadProgress));
        }

        public string DownloadTimeLeft
        {
            get => this.downloadTimeLeft;
            set => this.SetProperty(ref this.downloadTimeLeft, value, nameof(this.DownloadTimeLeft));
        }

        public string DownloadedFileSize
        {
            get => this.downloadedFileSize;
            set => this.SetProperty(ref this.downloadedFileSize, value, nameof(this.DownloadedFileSize));
        }

        /// <summary>
        /// The HTML of the marketing note, or the message shown in its place.
        /// </summary>
        public string HTMLFlowDocument
        {
            get => this.htmlFlowDocument;
            // Notifies like the download values, so the note or its replacement message can be
            // filled in after the item is shown.
            set => this.SetProperty(ref this.htmlFlowDocument, value, nameof(this.HTMLFlowDocument));
        }
    }
}
