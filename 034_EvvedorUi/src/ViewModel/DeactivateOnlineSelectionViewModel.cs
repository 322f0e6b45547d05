/*
 * Two view models for choosing licences to deactivate. The online one loads the active licences of
 * one base product through the licensing manager and passes the selection on to an online
 * deactivation view model. The offline subclass keeps the same list but opens the offline
 * licensing dialog for a single licence. The list is built once, in the constructor.
 * CloseDialogBox must be set before any command runs, because it is called without a null check.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Lists the active licences of a base product; the ones selected are deactivated online.
    /// </summary>
    public class DeactivateOnlineSelectionViewModel : ViewModelBase
    {
        protected readonly ILicenseManager licenseManager;

        public DeactivateOnlineSelectionViewModel(string baseProductName)
        {
            this.licenseManager = new LicensingManager();
            this.BaseProductName = baseProductName;
            this.CloseDialogCommand = new BaseCommand(this.CloseDialog);
            this.DeactivateCommand = new BaseCommand(this.Deactivate);
            // Loaded last, after BaseProductName is set, because the filter compares against that
            // name.
            this.ActiveLicenses = this.GetActiveLicenses();
        }

        public string BaseProductName { get; }

        public ObservableCollection<DeactivateModel> ActiveLicenses { get; }

        public Action CloseDialogBox { get; set; }

        public ICommand CloseDialogCommand { get; }

        public ICommand DeactivateCommand { get; }

        /// <summary>
        /// Deactivates the licences selected in the list (the command parameter) online.
        /// </summary>
        protected virtual void Deactivate(object selectedItems)
        {
            // The command parameter is the list's selected items. A null parameter becomes an
            // empty selection, and every item must be a DeactivateModel or the cast throws.
            var selected = new ObservableCollection<DeactivateModel>(((IEnumerable)selectedItems ?? new DeactivateModel[0]).Cast<DeactivateModel>());
            // The new view model is handed this dialog's close action. The raw parameter is passed
            // on alongside the copied collection.
            new OnlineDeactivateDialogViewModel(selected) { CloseDialogBox = this.CloseDialogBox }.DeactivateOnline(selectedItems);
        }

        private ObservableCollection<DeactivateModel> GetActiveLicenses()
        {
            try
            {
                // Keeps only details whose base product name matches exactly and flattens their
                // active licences into rows. For example, two matching details with 2 and 3
                // licences give 5 rows. A licence with no feature list gets null Features.
                return new ObservableCollection<DeactivateModel>(this.licenseManager.GetAllLicenseDetails()
                    .Where(details => details.BaseProductName == this.BaseProductName)
                    .SelectMany(details => details.ActiveLicenses.Select(active => new DeactivateModel
                    {
                        ActivationId = active.ActivationId,
                        BaseProductName = details.BaseProductName,
                        BaseProductVersion = details.BaseProductVersion,
                        Features = active.lstFeatures?.Select(f => new Feature { Name = f.Name, Version = f.Version }).ToList()
                    })));
            }
            catch (Exception exception)
            {
                // A failed load is logged, reported in an error dialog, and leaves the list empty
                // rather than null.
                LogWriter.Error("DeactivateSelectionViewModel.GetActiveLicenses", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "GetAllLicenseDetails");
                new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(exception.Message, false), UiHelper.DialogType.Error).ShowMessage();
                return new ObservableCollection<DeactivateModel>();
            }
        }

        private void CloseDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }

    /// <summary>
    /// Lists the active licences of a base product; the one selected is deactivated offline.
    /// </summary>
    public class DeactivateOfflineSelectionViewModel : DeactivateOnlineSelectionViewModel
    {
        public DeactivateOfflineSelectionViewModel(string baseProductName) : base(baseProductName)
        {
        }

        /// <summary>
        /// Opens the offline deactivation for the licence selected (the command parameter).
        /// </summary>
        protected override void Deactivate(object selectedItem)
        {
            // Anything other than a single DeactivateModel, null included, does nothing. The
            // selection dialog closes before the offline dialog opens modally.
            if (selectedItem is DeactivateModel license)
            {
                this.CloseDialogBox();
                new OfflineLicensingDialog(ActionType.Deactivate, license).ShowDialog();
            }
        }
    }
}
