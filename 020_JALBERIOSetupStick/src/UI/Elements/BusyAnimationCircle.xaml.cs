/*
 * Code-behind for a busy animation control; all it does is load the control's XAML content through
 * InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;

namespace JALBERIO.Setup.Stick.UI.Elements
{
    /// <summary>
    /// Interaction logic for BusyAnimationCircle.xaml
    /// </summary>
    public partial class BusyAnimationCircle : UserControl
    {
        public BusyAnimationCircle()
        {
            InitializeComponent();
        }
    }
}
