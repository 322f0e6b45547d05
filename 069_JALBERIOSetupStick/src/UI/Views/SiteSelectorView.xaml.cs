/*
 * Lets the user pick a web site from a supplied list and preselects "Default Web Site". IsValid
 * copies the selection into Model, or shows a message when nothing is picked.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Properties;
    using System;
    using System.Windows.Controls;
    using System.Windows.Data;

    /// <summary>
    /// Interaction logic for SiteSelectorView.xaml
    /// </summary>
    public partial class SiteSelectorView : UserControl, IViewWithModel<string>
    {
        public SiteSelectorView(string[] sites)
        {
            InitializeComponent();
            cmbWebSite.SetBinding(ComboBox.ItemsSourceProperty, new Binding
            {
                Source = sites,
            });
            // IndexOf returns -1 when the default site is absent, which leaves nothing selected,
            // so IsValid fails until the user chooses a site.
            cmbWebSite.SelectedIndex = cmbWebSite.Items.IndexOf("Default Web Site");
        }

        public string Model
        {
            get;
            // Only IsValid sets this, so it stays null until a validation succeeds.
            private set;
        }

        public bool IsValid()
        {
            SetValidationMessage(string.Empty);
            if (cmbWebSite.SelectedItem == null)
            {
                SetValidationMessage(Properties.Resources.SelectWebSite);
                return false;
            }

            Model = cmbWebSite.SelectedItem.ToString();

            return true;
        }

        public void SetValidationMessage(string message)
        {
            // Queued on the dispatcher, so the text changes after the current UI work finishes,
            // not immediately.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                tbkValidationMessage.Text = message;
            }));
        }
    }
}
