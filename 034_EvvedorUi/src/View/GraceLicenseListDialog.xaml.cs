/*
 * Sets up the grace license list window. It passes the feature inventories and product name to
 * GraceLicenseListDialogViewModel, which becomes the binding source and closes the window through
 * the delegate below.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using System.Collections.ObjectModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for GraceLicenseListDialog.xaml
    /// </summary>
    public partial class GraceLicenseListDialog : Window
    {
        public GraceLicenseListDialog(ObservableCollection<FeatureInventory> featureInventories, string baseProductName)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var dataContext = new GraceLicenseListDialogViewModel(featureInventories, baseProductName);
            DataContext = dataContext;
            // Wires the window's Close method into the view model unless the view model already
            // set a close delegate.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

    }
}
