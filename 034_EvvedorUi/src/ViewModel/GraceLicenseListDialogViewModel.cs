/*
 * Lists the features whose grace period has not started, lets the user check them one at a time or
 * all at once, and on confirmation opens the grace license dialog for the checked ones. The
 * constructor copies only items with GraceStatus NotStarted into a new collection. The items
 * themselves are shared with the caller, so checking one here changes the caller's object too.
 * AllSelected pushes its value into every listed item, while the item commands flip one item at a
 * time. The close path and the start path both call CloseDialogBox, which the view must set first.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.Model;
using Evvedor.Ui.Utility;
using Mlda = Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    public class GraceLicenseListDialogViewModel : ViewModelBase
    {
        #region Commands

        private readonly System.Windows.Input.ICommand closeGraceLicenseListDialogCommand;
        /// <summary>
        /// Gets the Close Grace License List Dialog command.
        /// </summary>
        public System.Windows.Input.ICommand CloseGraceLicenseListDialogCommand
        {
            get { return this.closeGraceLicenseListDialogCommand; }
        }

        private readonly System.Windows.Input.ICommand openStartGracePeriodDialogCommand;
        /// <summary>
        /// Gets the Open Start Grace Period Dialog command.
        /// </summary>
        public System.Windows.Input.ICommand OpenStartGracePeriodDialogCommand
        {
            get { return this.openStartGracePeriodDialogCommand; }
        }

        public System.Windows.Input.ICommand SelectedGraceItemCommand { get; set; }
        public System.Windows.Input.ICommand AllSelectedCommand { get; set; }

        #endregion
        private bool _allSelected = false;
        public bool AllSelected
        {
            get
            {
                return _allSelected;
            }
            set
            {
                _allSelected = value;
                // Items are updated before the change is announced, so anything reacting to
                // AllSelected already sees every item's IsChecked matching the new value.
                AllSelectedChanged(value);
                this.OnPropertyChanged("AllSelected");
            }
        }
        private ObservableCollection<FeatureInventory> featureInventories;
        public ObservableCollection<FeatureInventory> FeatureInventories
        {
            get { return featureInventories; }
            set
            {
                featureInventories = value;
                this.OnPropertyChanged("FeatureInventories");
            }
        }

        private List<FeatureInventory> _featureInventories;

        private FeatureInventory selectedFeatureUpdate;
        public FeatureInventory SelectedFeatureUpdate
        {
            get { return this.selectedFeatureUpdate; }
            set
            {
                this.selectedFeatureUpdate = value;
                this.OnPropertyChanged("SelectedFeatureUpdate");
            }
        }

        public string BaseProductName { get; set; }
        #region CONSTRUCTOR

        /// <summary>
        /// Initializes a new instance of the GraceLicenseListDialogViewModel class.
        /// </summary>
        public GraceLicenseListDialogViewModel(ObservableCollection<FeatureInventory> featureInventories, string baseProductName)
        {
            this.InitializebaseCommand();
            this.BaseProductName = baseProductName;
            this.closeGraceLicenseListDialogCommand = new BaseCommand(this.CloseGraceListLicenseDialog);
            this.openStartGracePeriodDialogCommand = new BaseCommand(this.OpenStartGracePeriodDialog);
            this.featureInventories = new ObservableCollection<FeatureInventory>(featureInventories.Where(x=>x.GraceStatus.Equals(GraceStatusInfo.NotStarted)).ToList());
        }

        #endregion
        /// <summary>
        /// Set by the view to close its window; the close command and the start-grace command both
        /// invoke it without a null check.
        /// </summary>
        public Action CloseDialogBox { get; set; }
        public void InitializebaseCommand()
        {
            // Both commands flip IsChecked on the FeatureInventory passed as the command
            // parameter. A parameter of another type throws InvalidCastException, and null throws
            // NullReferenceException.
            this.SelectedGraceItemCommand = new BaseCommand(SelectedGraceItem);
            this.AllSelectedCommand = new BaseCommand(AllSelectedGraceItem);
        }

        private void CloseGraceListLicenseDialog(object sender)
        {
            this.featureInventories = new ObservableCollection<FeatureInventory>(featureInventories.Where(x => x.IsChecked = false).ToList());
            CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
        private void SelectedGraceItem(object selectedFeatureUpdate)
        {
            FeatureInventory selectedFeatures = (FeatureInventory)selectedFeatureUpdate;
            selectedFeatures.IsChecked = !selectedFeatures.IsChecked;
        }
        private void AllSelectedGraceItem(object selectedFeatureUpdate)
        {
            FeatureInventory selectedFeatures = (FeatureInventory)selectedFeatureUpdate;
            selectedFeatures.IsChecked = !selectedFeatures.IsChecked;
        }
        private void OpenStartGracePeriodDialog(object obj)
        {
            // Example: with three listed items of which two are checked, those two are kept; with
            // none checked the method does nothing and this dialog stays open.
            var selectedFeatures = new ObservableCollection<FeatureInventory>(featureInventories.Where(x => x.IsChecked.Equals(true)).ToList());

            if (selectedFeatures.Count != 0)
            {
                // The held collection is narrowed to the checked items before this dialog closes,
                // and that narrowed set is what the grace license dialog receives along with the
                // product name.
                this.featureInventories = new ObservableCollection<FeatureInventory>(featureInventories.Where(x => x.IsChecked.Equals(true)).ToList());
                CloseDialogBox();
                GraceLicenseDialog grace = new GraceLicenseDialog(this.featureInventories,this.BaseProductName);
                // ShowDialog blocks here until the grace license dialog is closed.
                grace.ShowDialog();
            }
        }
        private void AllSelectedChanged(bool input)
        {
            // This overwrites any individual checks: setting AllSelected to false clears every
            // item, including ones checked through SelectedGraceItemCommand.
            foreach (FeatureInventory updateFeatureInventory in this.FeatureInventories)
            {
                updateFeatureInventory.IsChecked = input;
            }
        }
    }
}
