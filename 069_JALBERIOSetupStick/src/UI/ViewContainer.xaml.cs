/*
 * WPF window that hosts one setup view at a time and can be locked against closing. Calls that
 * change the window are queued through the Dispatcher, so other threads can make them and they run
 * later on the UI thread. Load shows the window modally and blocks until it closes.
 */
using JALBERIO.Setup.Stick.UI;
using System;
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
            get
            {
                return this.Title;
            }
            set
            {
                // Sets the window title and the title label together, so both show the same ID.
                lblTitle.Content = this.Title = value;
            }
        }

        public bool IsLocked
        {
            get
            {
                return !btnClose.IsEnabled;
            }
            set
            {
                // Locking disables the close button; because the change is queued, IsLocked keeps
                // its old value until the dispatcher runs it.
                this.Dispatcher.BeginInvoke(new Action(() => btnClose.IsEnabled = !value));
            }
        }

        public ViewContainer(string ID, IEngine engine) : base()
        {
            InitializeComponent();
            this.ID = ID;
            this.engine = engine;
            this.Closing += ViewContainer_Closing;
        }

        public void Load()
        {
            this.ShowDialog();
        }

        public void SetView(IView view)
        {
            // Clears the previous view before adding the new one, so only one page is shown.
            this.Dispatcher.BeginInvoke(new Action(() =>
                                       {
                                           stkPages.Children.Clear();
                                           stkPages.Children.Add(view as System.Windows.Controls.UserControl);
                                       }));
        }

        private void LblTitle_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() => this.DragMove()));
        }

        private void BtnMinimize_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() => this.WindowState = System.Windows.WindowState.Minimized));
        }

        private void BtnClose_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() => this.Close()));
        }

        public void Abort()
        {
            this.Dispatcher.BeginInvoke(new Action(() => this.Close()));
        }

        /// <summary>
        /// Reports every close attempt to the engine status, then cancels the close while the
        /// window is locked, so neither Abort nor the close button can shut a locked window.
        /// </summary>
        private void ViewContainer_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            engine.Status.ViewContainerClosing();
            e.Cancel = IsLocked;
        }
    }
}
