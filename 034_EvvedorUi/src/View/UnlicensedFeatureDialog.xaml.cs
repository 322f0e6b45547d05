/*
 * Shows unlicensed features with a product display name through a view model. The dialog is
 * centered over the main window, and the view model closes it via the window's Close method.
 */
using System.Collections.ObjectModel;
using System.Windows;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for UnlicensedFeatureDialog.xaml
    /// </summary>
    public partial class UnlicensedFeatureDialog
    {
        public UnlicensedFeatureDialog(ObservableCollection<FeatureInventory> unlicensedFeatures, string productDisplayName)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var unlicensedFeatureDialogViewModel = new UnlicensedFeatureDialogViewModel(unlicensedFeatures, productDisplayName);
            DataContext = unlicensedFeatureDialogViewModel;
            // If the view model already has a close action, it is kept and Close is not assigned.
            if (unlicensedFeatureDialogViewModel.CloseDialogBox == null)
            {
                unlicensedFeatureDialogViewModel.CloseDialogBox = Close;
            }
        }
    }
}
