namespace Evvedor.Ui.UserControls
{
    using Evvedor.Ui.ViewModel;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for WindowFooter.xaml
    /// </summary>
    public partial class WindowFooter : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WindowFooter"/> class.
        /// </summary>
        public WindowFooter()
        {
            this.InitializeComponent();
            // Set after InitializeComponent, and each footer gets its own view model.
            this.DataContext = new FooterViewModel();
        }
    }
}
