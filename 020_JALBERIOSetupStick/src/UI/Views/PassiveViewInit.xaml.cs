/*
 * Start view for passive mode. As soon as it is loaded, it hands the stored launch action to the
 * strategy, so no user input is needed.
 */
using System.Windows.Controls;
using JALBERIO.Setup.Stick.Strategies;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Windows;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class PassiveViewInit : UserControl, IView
    {
        private ILog log;
        private ViewStrategyBase strategy;
        private LaunchAction action;

        public PassiveViewInit(ILog log, ViewStrategyBase strategy, LaunchAction action)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            // The strategy runs from Loaded rather than in the constructor, so it starts only
            // after the view is placed in a window.
            Loaded += View_Loaded;
        }
        
        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            strategy.Execute(action);
        }
    }
}
