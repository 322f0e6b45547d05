/*
 * Holds one Licenses row as plain data with no change notification, so edits made after binding
 * are not pushed to the view. The row's actions and its per-feature items sit in the two lists at
 * the end.
 */
namespace Evvedor.Ui.Model
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    /// <summary>
    /// One row of the Licenses tab: the licences of one base product.
    /// </summary>
    public class LicenseInventory
    {
        public string Product { get; set; }

        public string BaseProductName { get; set; }

        public string BaseProductVersion { get; set; }

        public string FeatureName { get; set; }

        public string Version { get; set; }

        public string LicenseType { get; set; }

        public string Status { get; set; }

        public string Expires { get; set; }

        public bool ExpiringSoon { get; set; }

        public string ActivationId { get; set; }

        public string LicensedFeaturesString { get; set; }

        /// <summary>
        /// Each action carries its own command, visibility, enabled state and tooltip, so the row
        /// alone decides what is offered.
        /// </summary>
        public List<LicenseAction> LicenseActions { get; set; }

        public ObservableCollection<FeatureInventory> FeatureInventories { get; set; }
    }
}
