/*
 * Builds a dialog around a view model that holds the given feature inventories and base product
 * name. The dialog is centered over the application's main window, and the view model can close it
 * through the window's Close method.
 */
using System.Collections.ObjectModel;
using System.Windows;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for GraceLicenseDialog.xaml
    /// </summary>
    public partial class GraceLicenseDialog
    {
        public GraceLicenseDialog(ObservableCollection<FeatureInventory> featureInventories, string baseProductName)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var graceLicenseDialogViewModel = new GraceLicenseDialogViewModel()
            {
                FeatureInventories = featureInventories,
                BaseProductName = baseProductName
            };
            DataContext = graceLicenseDialogViewModel;
            // The close action is only filled in when the view model has none, so an action that
            // is already set is kept.
            if (graceLicenseDialogViewModel.CloseDialogBox == null)
            {
                graceLicenseDialogViewModel.CloseDialogBox = Close;
            }
        }
    }
}
