namespace Evvedor.Ui.Model
{
    using System.Windows;
    using System.Windows.Input;

    /// <summary>
    /// An action offered for a row of the Licenses tab.
    /// </summary>
    public class LicenseAction
    {
        public string ActionId { get; set; }

        public string ActionName { get; set; }

        public Visibility Visibility { get; set; }

        public bool IsEnabled { get; set; }

        public string ToolTip { get; set; }

        public ICommand Command { get; set; }
    }
}
