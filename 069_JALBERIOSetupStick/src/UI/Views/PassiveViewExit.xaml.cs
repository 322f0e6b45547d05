/*
 * Logs each supplied exception message and closes the hosting window as soon as the view is
 * loaded, so the passive flow ends without showing an error screen.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for PassiveViewExit.xaml
    /// </summary>
    public partial class PassiveViewExit : UserControl, IExceptionView
    {
        private ILog log;

        public PassiveViewExit(ILog log)
        {
            InitializeComponent();
            this.log = log;
            this.Loaded += View_Loaded;
        }

        public void SetMessages(string[] exceptionMessages)
        {
            foreach (string message in exceptionMessages)
            {
                log.LogMessage(message);
            }
        }

        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).Close();
        }
    }
}
