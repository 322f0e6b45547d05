/*
 * Shows the available network adapters in a drop-down and, once validated, exposes the chosen one
 * as Model. The constructor builds one combo box item per adapter in list order, so a selected
 * index maps straight back onto networkAdapters. It preselects the adapter that matches the
 * previous selection. Model stays unset until IsValid has succeeded.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using JALBERIO.Setup.Stick.Network;
using JALBERIO.Setup.Stick.Properties;
using System.Windows.Data;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class NetworkSelectorView : UserControl, IViewWithModel<NetworkAdapterModel>, IViewWithValidation
    {
        #region private fields
        private readonly IList<NetworkAdapterModel> networkAdapters;
        /// <summary>
        /// Items are kept in the same order as networkAdapters, which IsValid relies on when it
        /// maps the selected index back to an adapter.
        /// </summary>
        private readonly List<ComboBoxItem> comboBoxItems = new List<ComboBoxItem>();
        #endregion

        #region Properties

        public NetworkAdapterModel Model { get; private set; }

        #endregion

        #region Constructor
        public NetworkSelectorView(IList<NetworkAdapterModel> networkAdapters, NetworkAdapterModel previousNetworkAdapter)
        {
            this.networkAdapters = networkAdapters;
            InitializeComponent();
            // Stays 0 when there is no previous adapter or nothing matches, so the first adapter
            // is preselected.
            int index = 0;
            for (var i = 0; i < networkAdapters.Count; i++)
            {
                var network = networkAdapters[i];
                var comboBoxItem = new ComboBoxItem();
                var textBlock = new TextBlock();
                textBlock.Text = network.Name + " - " + network.IpAddress;
                comboBoxItem.Content = textBlock;
                comboBoxItems.Add(comboBoxItem);

                if (previousNetworkAdapter == null)
                {
                    continue;
                }

                //Determine label to select by default based off of prev selection
                if (network.MacAddress == previousNetworkAdapter.MacAddress || network.IpAddress == previousNetworkAdapter.IpAddress)
                {
                    // Either a MAC or an IP match counts; since the loop keeps going, the last
                    // matching adapter wins.
                    index = i;
                }
            }

            // The list is bound once as the items source; later changes to comboBoxItems are not
            // picked up.
            cmNetwork.SetBinding(ItemsControl.ItemsSourceProperty, new Binding() {Source = comboBoxItems});
            cmNetwork.SelectedIndex = index;
        }
        #endregion

        #region Methods
        public bool IsValid()
        {
            SetValidationMessage(string.Empty);
            
            if (cmNetwork.SelectedItem == null)
            {
                SetValidationMessage(Properties.Resources.SelectNetworkAdapter);
                return false;
            }

            // Works because the items were built in the same order as networkAdapters.
            Model = networkAdapters[cmNetwork.SelectedIndex];
            return true;
        }

        public void SetValidationMessage(string message)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                tbkValidationMessage.Text = message;
            }));
        }
        #endregion
    }
}
