/*
 * Builds the grace licence list for one product once, at construction. It asks a new
 * LicensingManager for all grace licence details and keeps those whose feature name and version
 * match one of the product's feature inventories. If that call throws, the error is logged, the
 * list stays empty and an error notification is shown, so the dialog still opens. Closing runs the
 * view's callback, then calls AdornSetter.RemoveDisabledLook.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ExternalInterface.MLDA.Impl;
using Evvedor.Ui.Model;
using Evvedor.Ui.Properties;
using Evvedor.Ui.View;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Shows the grace licences of the features of a product.
    /// </summary>
    public class GraceLicenseViewDetailsDialogViewModel : ViewModelBase
    {
        public GraceLicenseViewDetailsDialogViewModel(LicenseInventory selectedFeature)
        {
            this.ProductName = selectedFeature.Product;
            this.CloseDialogCommand = new BaseCommand(this.CloseDialog);
            try
            {
                // Name and version must match on the same inventory. With inventories (A, 1.0) and
                // (B, 2.0), a grace entry (A, 2.0) is dropped.
                this.GraceLicenses = new ObservableCollection<GraceLicenseDetails>(new LicensingManager().GetGraceLicenseDetails()
                    .Where(grace => selectedFeature.FeatureInventories.Any(f => f.FeatureName == grace.FeatureName && f.FeatureVersion == grace.FeatureVersion)));
            }
            catch (Exception exception)
            {
                LogWriter.Error("GraceLicenseViewDetailsDialogViewModel", "Exception occurred on CLC call, response code {0} received for {1}.", exception.Message, "GetGraceLicenseDetails");
                this.GraceLicenses = new ObservableCollection<GraceLicenseDetails>();
                new NotificationDialog(Resource.SAM_WindowTitleForGenericError, UserNotification.GetNotification(exception.Message, false), UiHelper.DialogType.Error).ShowMessage();
            }
        }

        public string ProductName { get; }

        public ObservableCollection<GraceLicenseDetails> GraceLicenses { get; }

        public Action CloseDialogBox { get; set; }

        public ICommand CloseDialogCommand { get; }

        private void CloseDialog(object sender)
        {
            this.CloseDialogBox();
            AdornSetter.RemoveDisabledLook();
        }
    }
}
