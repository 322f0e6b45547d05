/*
 * Hands control to the install strategy with the given launch action as soon as the view has
 * loaded, without waiting for any user input.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Strategies;
    using System.Windows;
    using System.Windows.Controls;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

    /// <summary>
    /// Interaction logic for PassiveViewInit.xaml
    /// </summary>
    public partial class PassiveViewInit : UserControl
    {
        private ViewStrategyBase strategy;
        private ILog log;
        private LaunchAction action;

        public PassiveViewInit(ILog log, ViewStrategyBase strategy, LaunchAction action)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            this.Loaded += View_Loaded;
        }

        /// <summary>
        /// Running from Loaded rather than the constructor means the view is already inside its
        /// window when the strategy starts.
        /// </summary>
        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            strategy.Execute(action);
        }
    }
}
