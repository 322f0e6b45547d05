/*
 * Shows a dialog backed by a view model that closes it through the window's Close method and
 * records the user's choice. Callers read that choice through a DialogResult property that hides
 * the window's own property.
 */
using System.Windows;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for LicenseRequiredDialog.xaml
    /// </summary>
    public partial class LicenseRequiredDialog
    {
        public LicenseRequiredDialog()
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var licenseRequiredDialogViewModel = new LicenseRequiredDialogViewModel();
            DataContext = licenseRequiredDialogViewModel;
            if (licenseRequiredDialogViewModel.CloseDialogBox == null)
            {
                licenseRequiredDialogViewModel.CloseDialogBox = Close;
            }
        }

        //Gets the Dialog result chosen by the user.
        public new LicenseRequiredDialogResult DialogResult
        {
            get
            {
                // The new modifier hides Window.DialogResult, so the value comes from the view
                // model's LicenseRequiredDialogResult rather than the window's nullable bool.
                return ((LicenseRequiredDialogViewModel) DataContext).DialogResult;
            }
        }
    }
}
