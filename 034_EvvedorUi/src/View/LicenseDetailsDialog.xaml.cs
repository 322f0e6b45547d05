/*
 * Lists license inventories through a view model that closes the dialog via the window's Close
 * method. The handlers pass wheel scrolling from row details up to the parent and toggle a row's
 * expansion on click. They also stop the grid from scrolling focused items into view, and on close
 * they run the view model's closing command, drop the data context and trim the process working
 * set.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Evvedor.Ui.Model;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Interaction logic for LicenseDetailsDialog.xaml
    /// </summary>
    public partial class LicenseDetailsDialog
    {
        public LicenseDetailsDialog(List<LicenseInventory> licenseInventories)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var licenseDetailsDialogViewModel = new LicenseDetailsDialogViewModel(licenseInventories);
            DataContext = licenseDetailsDialogViewModel;
            if (licenseDetailsDialogViewModel.CloseDialogBox == null)
            {
                licenseDetailsDialogViewModel.CloseDialogBox = Close;
            }
        }

        //Deactivate the scrolling for LicenseDetails of Active licenses.
        private void ActiveRowDetails_OnPreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            e.Handled = true;
            // Marking the event handled stops the details element from scrolling itself. A new
            // wheel event with the same delta is raised on the parent, so the outer grid scrolls
            // instead.
            var mouseWheelEvent = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
            {
                RoutedEvent = MouseWheelEvent,
                Source = sender
            };
            (((Control) sender).Parent as UIElement).RaiseEvent(mouseWheelEvent);
        }

        private void DataGridCellsPresenter_MouseUp(object sender, MouseButtonEventArgs e)
        {
            DependencyObject selectedRow = (DependencyObject)e.OriginalSource;
            // Walks up the visual tree from the clicked element to its enclosing DataGridRow. A
            // click outside any row ends at null and changes nothing.
            while (selectedRow != null && !(selectedRow is DataGridRow))
            {
                selectedRow = VisualTreeHelper.GetParent(selectedRow);
            }
            // The row's item is cast to LicenseViewDetails and its IsExpanded flag is flipped, so
            // each click opens or closes that row's details.
            if (selectedRow != null)
            {
                ((LicenseViewDetails) ((DataGridRow) selectedRow).Item).IsExpanded = !((LicenseViewDetails) ((DataGridRow) selectedRow).Item).IsExpanded;
            }
        }

        private void LicenseDataGrid_OnRequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Handling the request keeps the grid from scrolling a row or cell into view when it
            // gets focus.
            e.Handled = true;
        }

        private void LicenseDetailsDialog_OnClosed(object sender, EventArgs e)
        {
            // The handler unsubscribes itself, then runs WindowClosing before the data context is
            // cleared, because the cast needs the view model still in place.
            Closed -= LicenseDetailsDialog_OnClosed;
            ((LicenseDetailsDialogViewModel) DataContext).WindowClosing.Execute(null);
            DataContext = null;
            // Passing -1 for both sizes asks Windows to remove as many pages as it can from the
            // process working set.
            SetProcessWorkingSetSize(GetCurrentProcess(), -1, -1);
        }

        private void LicenseDetailsDialog_OnLoaded(object sender, RoutedEventArgs e)
        {
            Loaded -= LicenseDetailsDialog_OnLoaded;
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
