/*
 * Header control whose BundleName property reads and writes the content of a named label, so
 * setting it changes the text shown.
 */
using System.Windows;
using System.Windows.Controls;

namespace JALBERIO.Setup.Stick.UI.Elements
{
    /// <summary>
    /// Interaction logic for DefaultHeader.xaml
    /// </summary>
    public partial class DefaultHeader : UserControl
    {
        public string BundleName
        {
            // Reading calls ToString on Content, so while Content is null the getter throws
            // NullReferenceException.
            get { return this.BundleNameLabel.Content.ToString(); }
            set
            {
                this.BundleNameLabel.Content = value;
            }
        }
        public DefaultHeader()
        {
            InitializeComponent();
        }
    }
}
