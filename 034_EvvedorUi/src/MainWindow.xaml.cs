using System.Windows;
using System.Windows.Controls;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui
{
    /// <summary>
    /// The main window: the Licenses and Updates tabs.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            var viewModel = new MainViewModel();
            DataContext = viewModel;
            Closing += (sender, e) => viewModel.WindowClosing?.Execute(e);
        }

        /// <summary>
        /// The licences are sorted by the view model, by the header text of the column clicked.
        /// </summary>
        private void LicenseInventoryDataGrid_OnSorting(object sender, DataGridSortingEventArgs e)
        {
            e.Handled = true;
            ((MainViewModel)DataContext).LicenseViewDataContext?.LicenseInventoryOnSortingCommand?.Execute(e.Column.Header);
        }
    }
}
