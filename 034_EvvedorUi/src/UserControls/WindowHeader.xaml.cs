namespace Evvedor.Ui.UserControls
{
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using Evvedor.Common.Dto.Services.DataContracts;
    using Evvedor.Ui.ExternalInterface.MLDA.Impl;

    /// <summary>
    /// Interaction logic for WindowHeader.xaml
    /// </summary>
    public partial class WindowHeader : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WindowHeader"/> class.
        /// </summary>
        public WindowHeader()
        {
            this.InitializeComponent();
        }
      
        /// <summary>
        /// Runs each time the submenu opens, so the history entry reflects the current state.
        /// </summary>
        private void MenuItem_OnSubmenuOpened(object sender, RoutedEventArgs e)
        {
            try
            {
                var licenseHistory = new LicensingManager().ReadLicenseHistory();
                this.ViewLicenseHistory.IsEnabled = licenseHistory.Any();
            }
            catch (Exception)
            {
                // Any failure while reading history disables the entry instead of propagating.
                this.ViewLicenseHistory.IsEnabled = false;
            }
        }

        private void MachineTagMenuItem_OnClick(object sender, RoutedEventArgs e)
        {
            // The dialog shows an empty tag when the licence service cannot be read.
            GetMachineTagResponse machineTag = null;
            try
            {
                machineTag = new LicensingManager().GetMachineTag(new GetMachineTagRequest());
            }
            catch (Exception)
            {
            }

            new View.MachineTagDialog(machineTag).ShowDialog();
        }
    }
}
