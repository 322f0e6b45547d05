/*
 * Shows the history of one selected license inventory through a view model that closes the dialog
 * via the window's Close method. When the history grid loads, each resizable column gets a minimum
 * width from its header, and the window's minimum width becomes the sum of the column minimums.
 * Double clicks on the grid are swallowed, and closing runs the view model's closing command,
 * clears the data context and trims the working set.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;
using VisualTreeHelper = Evvedor.Ui.Utility.VisualTreeHelper;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for LicenseHistoryDialog.xaml
    /// </summary>
    public partial class LicenseHistoryDialog
    {
        public LicenseHistoryDialog(LicenseInventory selectedFeature)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var licenseHistoryDialogViewModel = new LicenseHistoryDialogViewModel(selectedFeature);
            DataContext = licenseHistoryDialogViewModel;
            if (licenseHistoryDialogViewModel.CancelDialogBox == null)
            {
                licenseHistoryDialogViewModel.CancelDialogBox = Close;
            }
        }

        private void LicenseHistoryDataGrid_OnLoaded(object sender, RoutedEventArgs eventArgs)
        {
            var parent = sender as DataGrid;
            if (parent == null)
            {
                return;
            }
            // This uses the project's own VisualTreeHelper, aliased above, to collect the column
            // headers found in the grid's visual tree.
            var dataGridColumnHeaderPresenters = VisualTreeHelper.GetVisualChildCollection<DataGridColumnHeader>(parent);
            
            // The sum starts at 8 before each column's minimum is added. For example, two columns
            // with minimums of 100 and 60 give a window minimum of 168.
            MinWidth = 8;
            foreach (var p in dataGridColumnHeaderPresenters)
            {
                // Headers that have no column are skipped and add nothing to the sum.
                if (p.Column == null)
                {
                    continue;
                }
                if (p.Column.CanUserResize)
                {
                    // A resizable column cannot shrink below the width of the first StackPanel
                    // inside its header, so the header must contain at least one StackPanel.
                    // Columns that cannot be resized keep their own MinWidth, which is still added
                    // below.
                    p.Column.MinWidth = VisualTreeHelper.GetVisualChildCollection<StackPanel>(p)[0].ActualWidth;
                }
                MinWidth = MinWidth + p.Column.MinWidth;
            }
        }

        private void LicenseHistoryDataGrid_OnPreviewMouseDoubleClick(object sender,
            MouseButtonEventArgs eventArgs)
        {
            // Marking the double click handled keeps it from going any further once it reaches the
            // grid.
            eventArgs.Handled = true;
        }

        private void LicenseHistoryDialog_OnClosed(object sender, EventArgs e)
        {
            // The handler unsubscribes first, and the closing command runs while DataContext still
            // holds the view model.
            Closed -= LicenseHistoryDialog_OnClosed;
            ((LicenseHistoryDialogViewModel)DataContext).WindowClosing.Execute(null);
            DataContext = null;
            // Asking Windows with -1 and -1 trims as much of the working set as it can after the
            // dialog closes.
            SetProcessWorkingSetSize(GetCurrentProcess(), -1, -1);
        }

        private void LicenseHistoryDialog_OnLoaded(object sender, RoutedEventArgs e)
        {
            Loaded -= LicenseHistoryDialog_OnLoaded;
        }

        [DllImport("KERNEL32.DLL", EntryPoint = "SetProcessWorkingSetSize", SetLastError = true,
            CallingConvention = CallingConvention.StdCall)]
        internal static extern bool SetProcessWorkingSetSize(IntPtr pProcess,
            int dwMinimumWorkingSetSize, int dwMaximumWorkingSetSize);

        [DllImport("KERNEL32.DLL", EntryPoint = "GetCurrentProcess", SetLastError = true,
            CallingConvention = CallingConvention.StdCall)]
        internal static extern IntPtr GetCurrentProcess();
    }
}
