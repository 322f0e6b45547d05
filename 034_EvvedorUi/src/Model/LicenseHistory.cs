namespace Evvedor.Ui.Model
{
    using System.Collections.ObjectModel;
    using Evvedor.Common.Dto.Services.DataContracts;

    /// <summary>
    /// One row of the license history dialog.
    /// </summary>
    public class LicenseHistory
    {
        public string FormattedActionDateTime { get; set; }

        public string Action { get; set; }

        public string BaseProductName { get; set; }

        public string BaseProductDisplayName { get; set; }

        /// <summary>
        /// The product as shown (and sorted) in the history: its display name.
        /// </summary>
        public string Product => this.BaseProductDisplayName;

        public string LicenseType { get; set; }

        public ObservableCollection<Feature> Features { get; set; }

        public bool IsBundleLicense { get; set; }
    }
}
