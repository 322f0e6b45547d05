/*
 * Describes the products of the license details dialog. Each product holds three lists of
 * per-licence rows, one for each state. Expired and deactivated rows reuse the active row's fields
 * through inheritance, and deactivated rows add their own deactivation fields. Only IsExpanded
 * raises change notification, so a product can be expanded or collapsed while its other values
 * stay as first bound.
 */
namespace Evvedor.Ui.Model
{
    using System.Collections.ObjectModel;

    /// <summary>
    /// One product of the license details dialog with its active, expired and deactivated licences.
    /// </summary>
    public class LicenseViewDetails : ModelBase
    {
        private bool isExpanded;

        public string ProductName { get; set; }

        public string Sku { get; set; }

        public string Status { get; set; }

        public string LicenseType { get; set; }

        public ObservableCollection<FeatureInventory> Features { get; set; }

        public ObservableCollection<ActiveLicenseViewDetails> ActiveLicenses { get; set; }

        public ObservableCollection<ExpiredLicenseViewDetails> ExpiredLicenses { get; set; }

        public ObservableCollection<DeactivatedLicenseViewDetails> DeactivatedLicenses { get; set; }

        public bool IsExpanded
        {
            get => this.isExpanded;
            // Every set raises PropertyChanged, even when the value does not change.
            set => this.SetProperty(ref this.isExpanded, value, nameof(this.IsExpanded));
        }
    }

    /// <summary>
    /// Base row for all three licence lists; every value is display text except the highlight flag.
    /// </summary>
    public class ActiveLicenseViewDetails
    {
        public string LicenseType { get; set; }

        public string ActivatedOn { get; set; }

        public string ActivationDateTime { get; set; }

        public string ActivationMethod { get; set; }

        public string ExpiredOn { get; set; }

        public string ExpiredDateTime { get; set; }

        public string ProductKey { get; set; }

        public string AomsOrderNumber { get; set; }

        public string Sku { get; set; }

        public bool IsLicenseHighlighted { get; set; }

        /// <summary>
        /// A single string here, unlike the Features collection on the product.
        /// </summary>
        public string Features { get; set; }
    }

    /// <summary>
    /// Adds no members, so its rows differ from active rows only by type.
    /// </summary>
    public class ExpiredLicenseViewDetails : ActiveLicenseViewDetails
    {
    }

    public class DeactivatedLicenseViewDetails : ActiveLicenseViewDetails
    {
        public string DeactivatedOn { get; set; }

        public string DeactivationDateTime { get; set; }

        public bool IsOfflineDeactivation { get; set; }

        public string DeactivationMethod { get; set; }

        public string RevokeId { get; set; }
    }
}
