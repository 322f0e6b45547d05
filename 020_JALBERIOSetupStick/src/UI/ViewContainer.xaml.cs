/*
 * Shows one view at a time in a modal window and routes its UI changes through the dispatcher. The
 * constructor hooks the Closing handler, Load opens the window modally, and SetView swaps the page
 * shown. Any close, whether from the button or from Abort, first reports to the engine's status
 * and is then cancelled if the container is locked.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;

namespace JALBERIO.Setup.Stick.UI
{
    /// <summary>
    /// Interaction logic for ViewContainer.xaml
    /// </summary>
    public partial class ViewContainer : Window, IViewContainer
    {
        private IEngine engine;

        public string ID
        {
            get { return this.Title; }
            // Sets both the window title and the title label, so the getter, which reads Title,
            // matches the visible caption.
            set { lblTitle.Content = this.Title = value; }
        }

        public bool IsLocked
        {
            // The lock has no backing field: it is stored as the inverse of the close button's
            // enabled state.
            get { return !btnClose.IsEnabled; }
            set
            {
                // Queued with BeginInvoke, so the getter can return the old value until the
                // dispatcher runs this action.
                this.Dispatcher.BeginInvoke(new System.Action(() => { btnClose.IsEnabled = !value; }));
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ViewContainer"/> class.
        /// </summary>
        public ViewContainer(string ID, IEngine engine)
        {
            InitializeComponent();
            this.ID = ID;
            this.engine = engine;
            Closing += new CancelEventHandler(ViewContainer_Closing);
        }

        public void Load()
        {
            // ShowDialog blocks the caller until the window closes.
            ShowDialog();
        }

        public void SetView(IView view)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                // Clearing first keeps a single page in the panel.
                stkPages.Children.Clear();
                stkPages.Children.Add(view as System.Windows.Controls.UserControl);
            }));
        }

        private void LblTitle_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() => { DragMove(); }));
        }

        private void BtnMinimize_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() => { this.WindowState = WindowState.Minimized; }));
        }

        private void BtnClose_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() => { Close(); }));
        }

        public void Abort()
        {
            this.Dispatcher.BeginInvoke(new System.Action(() => { Close(); }));
        }

        private void ViewContainer_Closing(object sender, CancelEventArgs e)
        {
            // Runs on every close request, including ones the next line cancels.
            engine.Status.ViewContainerClosing();
            e.Cancel = IsLocked;
        }
    }
}
