/*
 * Carries the data of one feature licence for binding. Only IsChecked tells the view when it
 * changes; changes to any other value after binding are not pushed to the view.
 * StackableInventories nests more items of this same type, so a feature can hold a tree of them.
 */
namespace Evvedor.Ui.Model
{
    using System.Collections.ObjectModel;

    /// <summary>
    /// One feature licence of a base product.
    /// </summary>
    public class FeatureInventory : ModelBase
    {
        private bool isChecked;

        public string FeatureName { get; set; }

        public string FeatureVersion { get; set; }

        public string FeatureDescription { get; set; }

        public string LicenseType { get; set; }

        public string Status { get; set; }

        public string ExpiresOn { get; set; }

        public bool IsFeatureExpiringSoon { get; set; }

        public string ActivationId { get; set; }

        public bool IsBundleLicense { get; set; }

        public int GraceStatus { get; set; }

        public int? LicensedQuantity { get; set; }

        public int MaxCount { get; set; }

        public int ConnectedCount { get; set; }

        public bool IsStackable { get; set; }

        public string SummarizeTexts { get; set; }

        public ObservableCollection<FeatureInventory> StackableInventories { get; set; }

        public bool IsChecked
        {
            get => this.isChecked;
            // SetProperty assigns the value and raises PropertyChanged on every set, even when the
            // value is unchanged.
            set => this.SetProperty(ref this.isChecked, value, nameof(this.IsChecked));
        }
    }
}
