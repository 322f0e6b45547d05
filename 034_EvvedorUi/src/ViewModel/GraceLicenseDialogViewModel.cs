/*
 * Starts a grace licence for each listed feature through the licensing manager, one by one, and
 * records a status text on each feature. It then closes this dialog and shows the same list in a
 * response dialog, together with licensed quantity cache data read before the loop.
 * FeatureInventories and BaseProductName are set from outside after construction, and both must be
 * set before the start command runs.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Utility;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Starts the grace period of the features chosen in the grace list, then shows each outcome.
    /// </summary>
    public class GraceLicenseDialogViewModel : ViewModelBase
    {
        private readonly ILicenseManager licenseManager;

        public GraceLicenseDialogViewModel()
        {
            this.licenseManager = new LicensingManager();
            this.CloseGraceLicenseDialogCommand = new BaseCommand(this.CloseGraceLicenseDialog);
            this.StartGraceLicenseCommand = new BaseCommand(this.StartGracePeriod);
        }

        public ObservableCollection<FeatureInventory> FeatureInventories { get; set; }

        public string BaseProductName { get; set; }

        public Action CloseDialogBox { get; set; }

        public ICommand CloseGraceLicenseDialogCommand { get; }

        public ICommand StartGraceLicenseCommand { get; }

        private void CloseGraceLicenseDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }

        private void StartGracePeriod(object sender)
        {
            UiHelper.SetBusyState();
            var cacheData = LicensedQuantityCache.GetInstance().GetLicensedQuantityCache();
            // A failure on one feature does not stop the rest: each call has its own try block,
            // and its exception message is turned into that feature's status text.
            foreach (var feature in this.FeatureInventories)
            {
                try
                {
                    this.licenseManager.StartGraceLicense(new StartGraceRequest { FeatureName = feature.FeatureName, FeatureVersion = feature.FeatureVersion, BaseProductName = this.BaseProductName });
                    feature.Status = Resource.SAM_GraceResponseListDialog_Success;
                }
                catch (Exception exception)
                {
                    // Logged as Info; the user sees the failure through the feature's status.
                    LogWriter.Info("GraceLicenseDialogViewModel.StartGracePeriod", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "StartGraceLicense");
                    feature.Status = UserNotification.GetNotification(exception.Message, false);
                }
            }
            // Closed only after every feature has been tried. The modal response dialog shows the
            // same feature objects with their new statuses.
            this.CloseDialogBox();
            new GraceLicenseListResponseDialog(this.FeatureInventories, cacheData).ShowDialog();
        }
    }
}
