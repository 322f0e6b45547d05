/*
 * Builds the first screen of the full setup UI and hands its button clicks back to the
 * StandardStrategy that created it. The constructor decides whether the custom button is offered
 * and loads the product and company logos from the customizations. Clicking install swaps the
 * install button for a spinner, then calls strategy.Install, which either returns to the tab view,
 * shows prerequisites or starts the install. Clicking custom switches the container to the
 * strategy's tab view.
 */
namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    using JALBERIO.Setup.DynamiteBA.Properties;
    using JALBERIO.Setup.DynamiteBA.UserInterface;
    using JALBERIO.Setup.Stick.UI;
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Threading;

    /// <summary>
    /// Interaction logic for InitView.xaml
    /// </summary>
    public partial class InitView : UserControl, IView
    {
        private readonly Color SolreTraBlue = Color.FromRgb(0, 84, 158);
        /// <summary>
        /// Set once in the constructor and used by both click handlers to call back into the
        /// strategy.
        /// </summary>
        private StandardStrategy strategy;



        /// <summary>
        /// Initializes a new instance of the <see cref="InitView"/> class.
        /// </summary>
        /// <param name="strategy">The strategy.</param>
        /// <param name="log">The bootstrapper log.</param>
        /// <param name="customizations">The customizations to this basic auto.</param>
        /// <param name="showCustomButton">Flag indicating that there was UIData defined.</param>
        public InitView(StandardStrategy strategy, Stick.ILog log, Customizations customizations, bool showCustomButton)
        {
            InitializeComponent();

            this.strategy = strategy;
            if (!showCustomButton)
            {
                // Hidden, unlike Collapsed, keeps the button's layout space, so the rest of the
                // screen does not shift when custom install is unavailable.
                this.btnCustom.Visibility = System.Windows.Visibility.Hidden;
            }
            else
            {
                this.btnInstall.ToolTip = JALBERIO.Setup.DynamiteBA.Properties.Resources.DefaultInstallToolTip;
                this.btnCustom.ToolTip = JALBERIO.Setup.DynamiteBA.Properties.Resources.CustomInstallToolTip;
            }

            if (customizations.ProductLogoFile != null)
            {
                // UriKind.Absolute means a relative path in the customizations makes the Uri
                // constructor throw.
                this.logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
            }
            else
            {
                // A missing logo is only logged, so the view still loads.
                log.LogMessage("no product logo found");
            }

            if (customizations.CompanyLogoFile != null)
            {
                this.smallLogo.Source = new BitmapImage(new Uri(customizations.CompanyLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no company logo found");
            }
        }



        /// <summary>
        /// Shows the spinner control
        /// </summary>
        private void Show_Spinner()
        {
            // Collapsing the install button removes it from layout, so it cannot be clicked again
            // while the spinner shows.
            this.btnInstall.Visibility = System.Windows.Visibility.Collapsed;
            this.btnInstallSpinner.Visibility = System.Windows.Visibility.Visible;
        }



        private void btnInstall_Click(object sender, RoutedEventArgs e)
        {
            // Send runs the spinner change right away; ApplicationIdle makes the dispatcher
            // process pending work such as layout and rendering first, so the spinner can appear
            // before the long-running Install call.
            this.Dispatcher.Invoke(Show_Spinner, DispatcherPriority.Send);
            this.Dispatcher.Invoke(strategy.Install, DispatcherPriority.ApplicationIdle);
        }



        private void btnCustom_Click(object sender, RoutedEventArgs e)
        {
            this.strategy.LoadCustom();
        }
    }
}
