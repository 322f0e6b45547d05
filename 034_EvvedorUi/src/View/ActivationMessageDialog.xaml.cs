using System.Collections.Generic;
using System.Windows;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    /// <summary>
    /// Lists the outcome of each licence of a multiple activation, or the selected activation files that could not be used.
    /// </summary>
    public partial class ActivationMessageDialog : Window
    {
        public ActivationMessageDialog(string dialogTitle, IDictionary<string, string> messages)
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new NotificationListDialogViewModel(dialogTitle, messages);
            DataContext = viewModel;
            viewModel.CloseDialogBox = Close;
        }

        public void ShowMessage()
        {
            AdornSetter.ApplyDisabledLook();
            ShowDialog();
        }
    }
}
