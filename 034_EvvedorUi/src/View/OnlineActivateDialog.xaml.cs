/*
 * Collects one or more product keys and hands them to OnlineActivateDialogViewModel for online
 * activation. AddProductKey turns a validated typed key into a removable row in
 * ProductKeyContainer and records it in txtBoxList and count; RemoveProductKey undoes one row;
 * Proceed gathers the listed keys plus a valid typed key into param for ProceedProduct. count and
 * txtBoxList must change together, since the add limit and the array size rely on them.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using Evvedor.Ui.AdornDecorator;
using Evvedor.Ui.CommandBase;
using Evvedor.Ui.ViewModel;

namespace Evvedor.Ui.View
{
    public partial class OnlineActivateDialog : Window
    {
        public OnlineActivateDialog(string featureName, string featureVersion, string displayFeatureName,
            string baseProductName, string basePRoductVersin, bool isBaseAction, string baseProductDisplayName)
        {
            InitializeComponent();
            isBaseProductAction = isBaseAction;
            if (isBaseAction) MasterAddProductKey.Visibility = Visibility.Collapsed;
            ProceedButton.IsEnabled = true;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Owner = Application.Current.MainWindow;
            var viewModel = new OnlineActivateDialogViewModel
            {
                FeatureName = featureName,
                FeatureVersion = featureVersion,
                DisplayFeatureName = displayFeatureName,
                BaseProductName = baseProductName,
                BaseProductVersion = basePRoductVersin,
                IsBaseProductAction = isBaseAction,
                BaseProductDisplayName = baseProductDisplayName
            };
            DataContext = viewModel;
            if (viewModel.CloseDialogBox == null)
            {
                viewModel.CloseDialogBox = Close;
            }
        }

        /// <summary>
        /// Number of key rows currently added; AddProductKey raises it and RemoveProductKey lowers
        /// it.
        /// </summary>
        int count = 0;
        /// <summary>
        /// The added key TextBoxes in the order they were added; ProductKeyExist and Proceed read
        /// their Text.
        /// </summary>
        List<TextBox> txtBoxList = new List<TextBox>();
        string[] param;

        bool isBaseProductAction = false;
        /// <summary>
        /// Limit on added rows, lowered to 1 by AddProductKey for a base-product action and never
        /// raised again here.
        /// </summary>
        private int _MaxProductKeyCount = 4;
        private bool proceedEnabled;

        private void AddProductKey(object sender, MouseButtonEventArgs e)
        {
            if (isBaseProductAction)
            {
                _MaxProductKeyCount = 1;
            }
            var viewModel = (OnlineActivateDialogViewModel)DataContext;
            // The flag tells ValidateProductKey whether the typed key is already in the list.
            var osExist = ProductKeyExist(ProductKeyTextBox.Text);
            if ((count < _MaxProductKeyCount) && viewModel.ValidateProductKey(ProductKeyTextBox.Text, osExist))
            {
                // With count at 1, the new row's TextBox is named ProductKey_2 and its panel
                // AddedProductKey_2.
                var countValue = count + 1; 
                count = countValue;
                var tbkTextBox = new TextBox
                {
                    Style = Application.Current.Resources["AddedProductKeyTextBox"] as Style,
                    Name = "ProductKey_" + countValue,
                    Text = ProductKeyTextBox.Text
                };

                var tbkClose = new TextBlock { Style = Application.Current.Resources["AddedProductKey"] as Style };
                // Each row's close TextBlock removes its own row, which is why the TextBox goes
                // into the panel first.
                tbkClose.PreviewMouseDown += RemoveProductKey;
                var stkPanel = new StackPanel
                {
                    Style = Application.Current.Resources["AddedProductKeyPanel"] as Style,
                    Orientation = Orientation.Horizontal
                };
                stkPanel.Children.Add(tbkTextBox);
                stkPanel.Children.Add(tbkClose);
                stkPanel.Name = "AddedProductKey_" + countValue;
                ProductKeyContainer.Children.Add(stkPanel);

                txtBoxList.Add(tbkTextBox);
                // With the limit of 4, the fourth accepted key makes count 4 and disables further
                // adding.
                if (count == _MaxProductKeyCount)
                {
                    MasterAddProductKey.IsEnabled = false;
                }
                ProductKeyTextBox.Text = string.Empty;
            }
        }

        private void RemoveProductKey(object sender, MouseButtonEventArgs e)
        {
            var viewModel = (OnlineActivateDialogViewModel)DataContext;
            // The sender is a row's close TextBlock, so its visual parent is that row's StackPanel
            // and child 0 is the TextBox added first.
            var p = (StackPanel)VisualTreeHelper.GetParent(sender as DependencyObject);
            ProductKeyContainer.Children.Remove(p);
            var productKey = (TextBox)VisualTreeHelper.GetChild(p, 0);
            count--;
            txtBoxList.Remove(productKey);
            // If the removed key matches the text still typed, it is validated again with the
            // duplicate flag false, since it is no longer listed.
            if (productKey.Text.Equals(ProductKeyTextBox.Text))
                viewModel.ValidateProductKey(ProductKeyTextBox.Text, false);
            if (count < 4) MasterAddProductKey.IsEnabled = true;
        }

        /// <summary>
        /// To check Product Key exist or not.
        /// </summary>
        private bool ProductKeyExist(string productKey)
        {
            // String == compares exactly, so keys differing only in letter case count as
            // different.
            for (var i = 0; i < txtBoxList.Count; i++)
            {
                if (txtBoxList[i].Text == productKey) return true;
            }
            return false;
        }

        private void Proceed(object sender, MouseButtonEventArgs e)
        {
            string enteredText = "";
            var viewModel = (OnlineActivateDialogViewModel)DataContext;
            var osExist = ProductKeyExist(ProductKeyTextBox.Text);
            bool validate = viewModel.ValidateProductKey(ProductKeyTextBox.Text,osExist);
            // proceedEnabled is set on each click, so only a typed key that validates on
            // this click takes the path that includes the typed text.
            proceedEnabled = validate;
            if (validate)
            {
                enteredText = ProductKeyTextBox.Text;
            }
            // This reads as (box empty and at least one added key) or a typed key that validated.
            // Example: two added keys plus a valid typed key give param of three, the two keys
            // then the typed one; two added keys and an empty box that fails validation give two.
            if(ProductKeyTextBox.Text == "" && txtBoxList.Count != 0 || proceedEnabled)
            {
                param = (proceedEnabled==false) ? new string[txtBoxList.Count] : new string[txtBoxList.Count+1];
                for (var i = 0; i < txtBoxList.Count; i++)
                {
                    param[i] = txtBoxList[i].Text;
                }
                    // Both branches put the typed key at index txtBoxList.Count, the last slot of
                    // the larger array.
                    if (proceedEnabled && txtBoxList.Count == 0)
                    {
                        param[0] = enteredText;
                    }
                    else if (proceedEnabled && txtBoxList.Count != 0)
                    {
                        param[txtBoxList.Count] = enteredText;
                    }
                    var proceedButton = (OnlineActivateDialogViewModel)DataContext;
                    proceedButton.ProceedProduct(param);
            }
        }
    }
}
