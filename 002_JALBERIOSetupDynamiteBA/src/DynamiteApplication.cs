/*
 * Bootstrapper application object that wires one shared ConditionContainer into Customizations and
 * then, once loaded, fills the container and hands control to a strategy. The bundle-detection
 * callbacks record a found base bundle and turn each found add-on into an uninstall failure.
 * Loaded builds the engine wrapper and runs the variable processor. It then loads conditions and
 * UI data from the bundle data file and appends its own default conditions. Finally it asks
 * StrategyFactory for the strategy that matches the sequence and client type.
 */
using System;
using JALBERIO.Setup.DynamiteBA.CustomFeatures;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Engines;
using JALBERIO.Setup.Stick.Engines.CustomLog;
using JALBERIO.Setup.Stick.LaunchConditions;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.DynamiteBA
{
    public class DynamiteApplication : BootstrapperProgram
    {      
        private ConditionContainer conditionContainer;
        private Customizations customizations;
        
        /// <summary>
        /// The container is created first because Customizations writes its parsed conditions
        /// straight into it, so both objects fill the same three lists.
        /// </summary>
        public DynamiteApplication() : base()
        {
            conditionContainer = new ConditionContainer(logger);
            customizations = new Customizations(conditionContainer);
        }
         
        protected override void FoundInstalledBundle()
        {
        }

        protected override void FoundBaseBundleForAddon(IBundle baseBundle)
        {
            // Loaded passes the value held at that moment to the base-bundle condition, so a base
            // bundle recorded after that point does not reach it.
            customizations.BaseBundle = baseBundle;

            logger.LogMessage("BaseBundleVersion: " + baseBundle.Version);
        }

        protected override void FoundAddonBundle(IBundle addonBundle)
        {
            logger.LogMessage("AddonBundleVersion: " + addonBundle.Version);

            // Each add-on found adds its own failure to the uninstall list, and that failure's
            // message names the add-on.
            this.conditionContainer.UninstallLaunchConditions.Add(new TriggerFailure(logger, addonBundle.Name + " must be uninstalled before this product can be uninstalled."));
        }

        protected override void Loaded()
        {
            logger.LogProperty(this, x => x.sequence);

            ServiceManager serviceManager = new ServiceManager(logger);
            WixEngine wixEngine = new WixEngine(this, new BootstrapperApplicationData(), logger, Command.Action, serviceManager);

            // Process custom features
            using (SetVariableProcessor processor = new SetVariableProcessor(wixEngine, logger))
            {
                processor.Process();
            }

            // These two loads sit outside the try below, so a missing data file leaves Loaded with
            // the raw exception, without the error dialog or the custom log.
            customizations.LoadLaunchConditions(logger, wixEngine);
            customizations.LoadUserInterface(logger, wixEngine);

            // MarketVersion is read first so the base-bundle condition built in the next block
            // receives it; when the variable is absent it stays null.
            if (wixEngine.StringVariables.Contains("MarketVersion"))
                customizations.MarketVersion = wixEngine.StringVariables["MarketVersion"];

            if (wixEngine.StringVariables.Contains("BaseMarketName"))
            {
                customizations.BaseMarketName = wixEngine.StringVariables["BaseMarketName"];
                
                // Add launch condition to prevent the install if the expected version of base product is not already installed
                conditionContainer.InstallLaunchConditions.Add(new BaseBundleInstalledAndCorrectVersion(logger, wixEngine.Bundle.Name, wixEngine.Bundle.Version, customizations.BaseMarketName, customizations.MarketVersion, customizations.BaseBundle));
            }

            // Prevent multiple installs at the same time
            conditionContainer.InstallLaunchConditions.Add(new PreventMultipleInstances(logger));
            // Install, repair and uninstall each get their own PreventMultipleInstances object.
            conditionContainer.RepairLaunchConditions.Add(new PreventMultipleInstances(logger));
            if (!IsSilent)
            {
                // Don't show error message for multiple uninstalls for silent uninstall (in case we have a product
                // that uninstalls the main program in order to run the installer).
                conditionContainer.UninstallLaunchConditions.Add(new PreventMultipleInstances(logger));
            }

            // Default launch conditions to prevent repairs if you haven't rebooted
            conditionContainer.RepairLaunchConditions.Add(new NoRebootRequired(logger, wixEngine));
            
            try
            {
                // The strategy is chosen by the sequence and client type held by the base class
                // and is loaded with the process's command-line arguments.
                StrategyFactory strategyFactory = new StrategyFactory(wixEngine, logger, customizations, conditionContainer);
                strategyFactory.GetStrategyFor(this.sequence, this.clientType).Load(Command.GetCommandLineArgs());
            }
            catch (Exception ex)
            {
                logger.LogException(ex);
                // On failure the error is logged, a custom log is written with an empty package
                // list, and the user sees the message and stack trace. The wrapped exception is
                // then rethrown so setup does not continue.
                CustomLog.CreateCustomLog(logger, new Package[] { }, new CurrentEnvironment(logger, wixEngine), wixEngine.Bundle.Name);

                System.Windows.MessageBox.Show("Error: " + ex.Message + "\n" + ex.StackTrace, wixEngine.Bundle.Name + " Setup", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);

                throw new Exception("Aborting setup", ex);
            }
        }
    }
}
