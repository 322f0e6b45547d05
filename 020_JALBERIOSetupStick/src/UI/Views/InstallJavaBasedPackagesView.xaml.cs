/*
 * Wizard page with one checkbox that decides whether Java-based packages are installed, exposed as
 * Model 1 or 0.
 */
using System.Windows.Controls;
using System.Text;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for installJavaBasedPackagesView.xaml
    /// </summary>
    public partial class InstallJavaBasedPackagesView : UserControl, IViewWithModel<int>
    {
        private readonly ILog log;
        /// <summary>
        /// Defaults to 1 and changes only when IsValid runs.
        /// </summary>
        private int installJavaBasedPackages = 1;

        public InstallJavaBasedPackagesView(ILog log)
        {
            this.InitializeComponent();
            this.log = log;
            this.SetTooltip();
        }

        public int Model => this.installJavaBasedPackages;

        /// <summary>
        /// Always passes; it copies the checkbox state into the Model, so Model reflects the box
        /// only after this call.
        /// </summary>
        public bool IsValid()
        {
            this.log.LogMessage($"assigning value from javaUI checkbox: {this.boxInstallJavaBasedPackages.IsChecked.Value}");

            this.installJavaBasedPackages = this.boxInstallJavaBasedPackages.IsChecked.Value ? 1 : 0;
            return true;
        }

        public void SetValidationMessage(string message)
        {
        }

        /// <summary>
        /// The header gets a trailing newline, and both the checkbox and its label receive the same
        /// anonymous DataContext with HeaderText and ToolTipText properties for their bindings.
        /// </summary>
        private void SetTooltip()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(Properties.Resources.InstallJavaUITooltipHeader);
            sb.Append('\n');

            this.installJavaUITooltipBox.DataContext = new { HeaderText = sb.ToString(), ToolTipText = Properties.Resources.InstallJavaUITooltipInfo };
            this.installJavaUITooltipLabel.DataContext = new { HeaderText = sb.ToString(), ToolTipText = Properties.Resources.InstallJavaUITooltipInfo };
        }
    }
}
