/*
 * Exit view for passive mode. It writes exception messages to the log instead of showing them and
 * closes its window once loaded.
 */
using System.Windows;
using System.Windows.Controls;

namespace JALBERIO.Setup.Stick.UI.Views
{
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
            Loaded += View_Loaded;
        }

        /// <summary>
        /// Each message becomes its own log entry; nothing is displayed.
        /// </summary>
        public void SetMessages(string[] exceptionMessages)
        {
            foreach (var message in exceptionMessages)
            {
                log.LogMessage(message);
            }
        }

        /// <summary>
        /// Runs when the control is loaded, so the hosting window closes right after it appears.
        /// </summary>
        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).Close();
        }
    }
}
