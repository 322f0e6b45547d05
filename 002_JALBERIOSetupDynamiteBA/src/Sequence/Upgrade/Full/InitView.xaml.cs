/*
 * Sets up the upgrade start screen. The constructor loads the product and company logos from
 * absolute file paths in the customizations, and writes a log message for each path that is null.
 * The upgrade button passes an Install action to the strategy that was given to the constructor.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.DynamiteBA.Properties;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full {
    public partial class InitView : UserControl, IView {
        private UpgradeStrategy strategy;

        public InitView(UpgradeStrategy strategy, ILog log, Customizations customizations) {
            InitializeComponent();

            this.strategy = strategy;

			if(customizations.ProductLogoFile != null) {
				// Because the Uri uses UriKind.Absolute, a relative path in ProductLogoFile throws
				// UriFormatException here, and the view is not built.
				logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
			}
			else {
				log.LogMessage("no product logo found");
			}
			
			if(customizations.CompanyLogoFile != null) {
				SmallLogo.Source = new BitmapImage(new Uri(customizations.CompanyLogoFile, UriKind.Absolute));
			}
			else {
				log.LogMessage("no company logo found");
			}
        }

        private void btnUpgrade_Click(object sender, RoutedEventArgs e) {
            // Always asks for Install, whatever action the bundle was started with on the command
            // line.
            strategy.Execute(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install);
        }
    }
}
