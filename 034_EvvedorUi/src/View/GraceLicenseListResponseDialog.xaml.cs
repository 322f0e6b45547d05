/*
 * Sets up the window that shows the grace license list response. It binds the window to a
 * GraceLicenseListResponseDialogViewModel built from the feature inventories and a string-keyed
 * map of StackableQuantity values.
 */
using Evvedor.Ui.Model;
using Evvedor.Ui.Utility;
using Evvedor.Ui.ViewModel;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for GraceLicenseListResponseDialog.xaml
    /// </summary>
    public partial class GraceLicenseListResponseDialog : Window
    {
        public GraceLicenseListResponseDialog(ObservableCollection<FeatureInventory> featureInventories, IDictionary<string, StackableQuantity> cacheData)
        {
            InitializeComponent();
            // Set startup location relative to owner
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            // Both arguments go straight to the view model; this code does not check, copy or
            // filter the dictionary.
            var dataContext = new GraceLicenseListResponseDialogViewModel(featureInventories, cacheData);
            DataContext = dataContext;
            // Gives the view model a way to close this window, keeping any close delegate it set
            // itself.
            if (dataContext.CloseDialogBox == null)
            {
                dataContext.CloseDialogBox = Close;
            }
        }

    }
}
