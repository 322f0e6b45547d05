/*
 * Builds the first screen of the full standard setup and hands both choices to the shared
 * StandardStrategy, which does the actual work. The screen either hides the custom-install button
 * or sets tooltips on both buttons, and loads the product and company logos from absolute file
 * paths.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.WiX;
using JALBERIO.Setup.Stick.IIS;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    public partial class InitView : UserControl, IView
    {
        private StandardStrategy strategy;

        public InitView(StandardStrategy strategy, ILog log, Customizations customizations, bool showCustomButton)
        {
            InitializeComponent();
            this.strategy = strategy;

            // Hidden keeps the button's layout slot, so the remaining button does not shift.
            // Tooltips are set only when both choices are offered.
            if (!showCustomButton)
            {
                btnCustom.Visibility = Visibility.Hidden;
            }
            else
            {
                btnInstall.ToolTip = Properties.Resources.DefaultInstallToolTip;
                btnCustom.ToolTip = Properties.Resources.CustomInstallToolTip;
            }
            // Logo paths must be absolute because the Uri is built with UriKind.Absolute. A null
            // path is only logged, and the image stays empty.
            if (customizations.ProductLogoFile != null)
            {
                logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
            if (customizations.CompanyLogoFile != null)
            {
                smallLogo.Source = new BitmapImage(new Uri(customizations.CompanyLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no company logo found");
            }
        }

        /// <summary>
        /// The click handlers keep no state of their own; what Install and LoadCustom do is decided
        /// by the strategy.
        /// </summary>
        private void btnInstall_Click(object sender, RoutedEventArgs e)
        {
            strategy.Install();
        }

        private void btnCustom_Click(object sender, RoutedEventArgs e)
        {
            strategy.LoadCustom();
        }
    }
}
