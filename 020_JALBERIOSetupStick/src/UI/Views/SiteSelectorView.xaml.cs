/*
 * Offers the given site names in a combo box and, in IsValid, copies the selected name into Model
 * or shows a message when nothing is selected.
 */
using JALBERIO.Setup.Stick.Validation;
using System;
using System.Windows.Controls;
using System.Windows.Data;

namespace JALBERIO.Setup.Stick.UI.Views
{
	public partial class SiteSelectorView : UserControl, IViewWithModel<string>, IViewWithValidation
	{
		public string Model { get; private set; }

		public SiteSelectorView(string[] sites)
		{
			InitializeComponent();
			cmbWebSite.SetBinding(ItemsControl.ItemsSourceProperty, new Binding() { Source = sites });
			// IndexOf returns -1 when that entry is absent, which leaves nothing selected, so
			// IsValid fails until the user picks a site.
			cmbWebSite.SelectedIndex = cmbWebSite.Items.IndexOf("Default Web Site");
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
			this.Dispatcher.BeginInvoke(new Action(() => tbkValidationMessage.Text = message));
		}
	}
}
