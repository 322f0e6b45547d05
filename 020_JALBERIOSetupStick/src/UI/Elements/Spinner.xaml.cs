/*
 * Spinner control that exposes two settings of its XAML elements: Size maps to the spinner
 * element's font size, and Duration maps to the animation's duration.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace JALBERIO.Setup.Stick.UI.Elements
{
    /// <summary>
    /// Interaction logic for Spinner.xaml
    /// </summary>
    public partial class Spinner : UserControl
    {
        public int Size
        {
            get 
            {
                // FontSize is a double, so the cast truncates; for example, 12.7 reads back as 12.
                return (int)spinner.FontSize;
            }
            set
            {
                spinner.FontSize = value;
            }
        }
        public Duration Duration
        {
            get { return this.animation.Duration; }
            set
            {
                this.animation.Duration = value;
            }
        }
        public Spinner()
        {
            InitializeComponent();
        }
    }
}
