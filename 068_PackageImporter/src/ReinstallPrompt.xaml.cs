/*
 * Asks whether to overwrite a package that is already installed. No closes the main window through
 * the controller; Yes starts the import with the Importer the controller has already built.
 */
using System.Windows;
using System.Windows.Controls;

namespace PackageImporter
{
    /// <summary>
    /// Interaction logic for ReinstallPrompt.xaml
    /// </summary>
    public partial class ReinstallPrompt : UserControl
    {
        private Log log;
        private Controller controller;

        public ReinstallPrompt(Log log, Controller controller)
        {
            InitializeComponent();
            this.log = log;
            this.controller = controller;
        }

        private void BtnNo_Click(object sender, RoutedEventArgs e)
        {
            log.LogMessage("user selected to not overwrite image");
            controller.ExitApplication();
        }

        private void BtnYes_Click(object sender, RoutedEventArgs e)
        {
            log.LogMessage("user selected to overwrite image");
            // This reuses the Importer from InitializePackageImport instead of reading the package
            // again.
            controller.StartImport();
        }
    }
}
