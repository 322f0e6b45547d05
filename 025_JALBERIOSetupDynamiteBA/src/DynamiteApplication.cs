/*
 * Runs as a WiX Burn bootstrapper application that chooses and starts one setup strategy. Run
 * creates the logger and notes a reboot resume. It then derives the sequence from the launch
 * action and install state, maps the display mode to a client type and starts detection. During
 * detection, related-bundle events can replace the sequence, record a base bundle or add launch
 * conditions. When detection completes, Loaded runs on a new STA thread: it reads bundle
 * variables, fills the shared condition container and customizations, and loads the strategy that
 * StrategyFactory picks for the final sequence and client type.
 */
using System;
using System.Linq;
using System.Threading;
using System.Windows;

using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Engines;
using JALBERIO.Setup.Stick.IIS;
using JALBERIO.Setup.Stick.LaunchConditions;
using JALBERIO.Setup.Stick.Engines.CustomLog;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.WiX;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.DynamiteBA.CustomFeatures;
using JALBERIO.Setup.DynamiteBA.Sequence;
using JALBERIO.Setup.DynamiteBA.Sequence.Help;
using JALBERIO.Setup.DynamiteBA.Sequence.Standard;
using JALBERIO.Setup.DynamiteBA.Sequence.Present;
using JALBERIO.Setup.DynamiteBA.Sequence.Resume;
using System.Xml.XPath;
using System.ServiceProcess;

namespace JALBERIO.Setup.DynamiteBA
{
    public class DynamiteApplication : BootstrapperApplication
    {
        /// <summary>
        /// Shared with customizations and filled by both the related-bundle handler and Loaded, so
        /// the per-action condition lists hold entries from both before the strategy is created.
        /// </summary>
        private ConditionContainer conditionContainer;

        private Customizations customizations;
        private SequenceType sequence;
        private ClientType clientType;
        private ILog logger;
        /// <summary>
        /// Set only by Run on a reboot resume; it forces IsInstalled to false and is passed to
        /// every sequence conversion.
        /// </summary>
        private bool resumingInstall = false;

        /// <summary>
        /// During a reboot resume this is false even when WixBundleInstalled is 1, so the sequence
        /// is chosen as for a bundle not yet installed.
        /// </summary>
        private bool IsInstalled
        {
            get
            {
                return !resumingInstall && Engine.NumericVariables["WixBundleInstalled"] == 1;
            }
        }

        /// <summary>
        /// Passive display counts as silent here, while clientType keeps Passive separate; this
        /// flag affects launch condition loading and the uninstall instance check.
        /// </summary>
        private bool IsSilent
        {
            get
            {
                return Command.Display != Display.Full;
            }
        }

        /// <summary>
        /// The handlers are attached here so they are in place before Run calls Detect; they use
        /// logger, which Run creates before that call.
        /// </summary>
        public DynamiteApplication()
        {
            conditionContainer = new ConditionContainer(logger);
            customizations = new Customizations(conditionContainer);

            this.DetectRelatedBundle += DynamiteApplication_DetectRelatedBundle;
            this.DetectComplete += DynamiteApplication_DetectComplete;
        }

        protected override void Run()
        {
            logger = new JALBERIO.Setup.Stick.Engines.EngineLog(this);
            logger.LogEngineVariable("WixBundleInstalled");
            logger.LogMessage("LaunchAction: " + Command.Action.ToString());
            logger.LogMessage("Command.Resume: " + Command.Resume.ToString());

            // On a reboot resume the engine string variable Resuming is set to "True", the text of
            // true.ToString().
            if (Command.Resume == ResumeType.Reboot)
            {
                resumingInstall = true;
                Engine.StringVariables["Resuming"] = true.ToString();
            }
            logger.LogMessage("Resuming install: " + resumingInstall.ToString());

            // Must come after the resume check because IsInstalled reads resumingInstall; the
            // related-bundle handler may still replace this value during detection.
            sequence = Command.Action.ConvertToSequenceType(IsInstalled, resumingInstall);
            logger.LogProperty(this, x => x.sequence);
            
            DetermineClientType();
            this.Engine.Detect();
        }

        /// <summary>
        /// Embedded and None map to Silent, Passive maps to Passive, and Full or any other value
        /// maps to Full; StrategyFactory pairs the result with the sequence.
        /// </summary>
        private void DetermineClientType()
        {
            logger.LogProperty(this, x => x.Command.Display);
            switch (Command.Display)
            {
                case Display.Embedded:
                case Display.None:
                    clientType = ClientType.Silent;
                    break;
                case Display.Passive:
                    clientType = ClientType.Passive;
                    break;
                default:
                    clientType = ClientType.Full;
                    break;
            }
            logger.LogProperty(this, x => Enum.GetName(typeof(ClientType), clientType));
        }

        /// <summary>
        /// A Dependent bundle becomes the base bundle. An Addon bundle adds a TriggerFailure entry
        /// to both the repair and uninstall condition lists. Any other relation records a base
        /// bundle only when it carries a version, and it recomputes the sequence from the reported
        /// operation.
        /// </summary>
        void DynamiteApplication_DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            logger.LogProperty(e, x => x.RelationType);
            logger.LogProperty(e, x => x.Operation);
            logger.LogProperty(e, x => x.BundleTag);

            if (e.RelationType == RelationType.Dependent)
            {
                customizations.BaseBundle = new Bundle(e.BundleTag, e.Version, null);
                logger.LogMessage("BaseBundleVersion: " + customizations.BaseBundle.Version);
            }
            else if (e.RelationType == RelationType.Addon)
            {
                conditionContainer.RepairLaunchConditions.Add(new TriggerFailure(logger, e.BundleTag + " is attempting to trigger a repair of this bundle but that is not necessary."));
                conditionContainer.UninstallLaunchConditions.Add(new TriggerFailure(logger, e.BundleTag + " must be uninstalled before this product can be uninstalled."));

                logger.LogMessage("AddonBundleVersion: " + e.Version);
            }
            else
            {
                if (e.Version != null)
                {
                    customizations.BaseBundle = new Bundle(e.BundleTag, e.Version, null);
                }

                // The current sequence is passed in, so with several related bundles each
                // conversion starts from the result of the previous one.
                sequence = e.Operation.ConvertToSequenceType(sequence, true, resumingInstall);
            }
        }

        /// <summary>
        /// Loaded runs on its own STA thread, which WPF views require; the handler returns at once
        /// without joining that thread.
        /// </summary>
        void DynamiteApplication_DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            var thread = new Thread(() => {
                logger.LogProperty(this, x => x.sequence);

                Loaded();
            });

            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }

        /// <summary>
        /// Order matters here. Variables are processed before MarketVersion and BaseMarketName are
        /// read, and MarketVersion is stored before the base-bundle condition that takes it is
        /// built. All launch conditions are added before the strategy is created.
        /// </summary>
        private void Loaded()
        {
            logger.LogProperty(this, x => x.sequence);

            var serviceManager = new ServiceManager(logger);
            var engine = new WixEngine(this, new BootstrapperApplicationData(), logger, Command.Action, serviceManager);

            // Custom code for processing commandline and bundle variables
            using (var setVariables = new SetVariableProcessor(engine, logger))
            {
                setVariables.Process();
            }

            if (engine.StringVariables.Contains("MarketVersion"))
            {
                customizations.MarketVersion = engine.StringVariables["MarketVersion"];
            }

            if (engine.StringVariables.Contains("BaseMarketName"))
            {
                customizations.BaseMarketName = engine.StringVariables["BaseMarketName"];
                // customizations.BaseBundle is still null here when no Dependent bundle, or no
                // other related bundle with a version, was detected.
                conditionContainer.InstallLaunchConditions.Add(new JALBERIO.Setup.Stick.LaunchConditions.BaseBundleInstalledAndCorrectVersion(logger, engine.Bundle.Name, engine.Bundle.Version, customizations.BaseMarketName, customizations.MarketVersion, customizations.BaseBundle));
            }

            customizations.Mode = sequence;

            customizations.LoadLaunchConditions(logger, engine, IsSilent);
            customizations.LoadUserInterface(logger, engine);

            conditionContainer.InstallLaunchConditions.Add(new PreventMultipleInstances(logger));
            conditionContainer.RepairLaunchConditions.Add(new PreventMultipleInstances(logger));
            if (!IsSilent)
            {
                // Whenever the UI is active - add the PreventMultipleInstances condition
                conditionContainer.UninstallLaunchConditions.Add(new PreventMultipleInstances(logger));
            }

            // This is a bit of an odd one out - nothing to do with the UI, but also doesn't need to run for all sequences including uninstall
            conditionContainer.RepairLaunchConditions.Add(new NoRebootRequired(logger, engine));

            // A failure while choosing or loading the strategy is logged, written to a custom log
            // with the package list and shown in a message box. It is then rethrown with the
            // original exception as the inner exception.
            try
            {
                // Create and execute a strategy for the given action
                StrategyFactory strategyFactory = new StrategyFactory(engine, logger, customizations, conditionContainer);
                // If there is no entry for this client type, the factory falls back to the Full
                // variant. Off Windows the command line is split into quoted runs or
                // whitespace-free tokens, with the quotes dropped: /log "C:\a b.txt" gives /log
                // and C:\a b.txt.
                IStrategy strategy = strategyFactory.GetStrategyFor(sequence, clientType);
                // GetCommandLineArgs calls shell32's CommandLineToArgvW, which only Windows has.
                strategy.Load(System.Environment.OSVersion.Platform == PlatformID.Win32NT ? this.Command.GetCommandLineArgs()
                    : System.Text.RegularExpressions.Regex.Matches(this.Command.CommandLine, "\"([^\"]*)\"|\\S+").Cast<System.Text.RegularExpressions.Match>().Select(m => m.Groups[1].Success ? m.Groups[1].Value : m.Value).ToArray());
            }
            catch (Exception ex)
            {
                logger.LogException(ex);

                CustomLog.CreateCustomLog(this.logger, engine.Bundle.Packages, new CurrentEnvironment(this.logger, engine), engine.Bundle.Name);

                // In a lambda so that Loaded compiles where WPF is missing (Mono); only this call then fails.
                new Action(() => MessageBox.Show($"Error: {ex.Message}\n{ex.StackTrace}", $"{engine.Bundle.Name} Setup", MessageBoxButton.OK, MessageBoxImage.Hand))();

                throw new Exception($"Aborting setup", ex);
            }
        }
    }
}
