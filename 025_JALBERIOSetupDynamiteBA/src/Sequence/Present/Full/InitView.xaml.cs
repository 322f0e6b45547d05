/*
 * Code-behind for the first screen of the full-UI maintenance flow. It shows the product and
 * company logos named in the customizations and logs a message for each logo that is not
 * configured. Its uninstall button hands control back to PresentStrategy.BeginUninstallSequence.
 */
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Full
{
    public partial class InitView : UserControl, IView
    {
        #region fields
        private PresentStrategy strategy;
        private Customizations customizations;
        #endregion fields
        public InitView(PresentStrategy strategy, ILog log, Customizations customizations)
        {
            InitializeComponent();
            this.strategy = strategy;
            this.customizations = customizations;
            if (customizations.ProductLogoFile != null)
            {
                // Logo paths must be absolute, because the Uri is built with UriKind.Absolute; a
                // relative path makes the Uri constructor throw.
                logo.Source = new BitmapImage(new System.Uri(customizations.ProductLogoFile, System.UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
            if (customizations.CompanyLogoFile != null)
            {
                SmallLogo.Source = new BitmapImage(new System.Uri(customizations.CompanyLogoFile, System.UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no company logo found");
            }
        }

       private void btnUninstall_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            // The strategy decides what comes next: the tab view, the prerequisite view or the
            // uninstall itself.
            strategy.BeginUninstallSequence();
        }

    }
}
