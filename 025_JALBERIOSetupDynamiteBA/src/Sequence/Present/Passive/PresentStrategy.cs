/*
 * Runs the passive-mode flow for a bundle that is already installed. Load acts on the launch
 * action given on the command line. For repair or uninstall, it declares the accepted switches,
 * maps the arguments onto them and shows the passive progress screen; any other action only logs a
 * message. In each handled path the engine is disposed before Load returns. The constructor fills
 * RUNTIMEDIRECTORY and HOSTNAME the same way as the full-UI strategy.
 */
using System;
using System.Linq;
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Passive
{
    public class PresentStrategy : ViewStrategyBase
    {
        /// <summary>
        /// The launch action requested on the command line; it selects the branch that Load takes.
        /// </summary>
        private LaunchAction commandAction;
        private IEnvironment environment;
        
        private Customizations customizations;

       
        public PresentStrategy(   IEngine engine, 
                                        IViewContainer viewContainer, 
                                        IExceptionView passiveExceptionView, 
                                        IProgressView passiveProgressView, 
                                        ILog bundleLog,
                                        IConditionContainer conditionContainer,
                                        LaunchAction commandAction,
                                        IEnvironment environment,
                                        Customizations customizations) :

                                        base(engine, viewContainer, passiveExceptionView,passiveProgressView,bundleLog, conditionContainer)
        {
            this.commandAction = commandAction;
            this.environment = environment;
            
            this.customizations = customizations;

            // A non-empty RUNTIMEDIRECTORY is kept, and a null or empty one takes the
            // environment's runtime directory. HOSTNAME is always overwritten.
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"])
                                                        ? this.environment.RuntimeDirectory 
                                                        : engine.StringVariables["RUNTIMEDIRECTORY"];
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;
        }

        #region methods
        public override void Load(string[] args = null)
        {

            // For a repair on a machine that already has a local SQL instance, the SqlExpress
            // package is disabled.
            if (commandAction == LaunchAction.Repair && environment.LocalSqlInstances.Any())
            {
                engine.DisablePackage("SqlExpress");
            }

            if (commandAction == LaunchAction.Uninstall || 
                commandAction == LaunchAction.Repair)
            {
                var parameterCollection = new ParameterCollection(engine);
                // SQL switches are declared only when the configured UI contains a view whose
                // exact type is SQLConnectionViewData.
                foreach (var tabData in customizations.UIData.Tabs)
                {
                    foreach (var viewData in tabData.Views)
                    {
                        if (viewData.GetType().Equals(typeof(SQLConnectionViewData)))
                        {
                            parameterCollection.Add(new StringParameter("SQLSERVER", false));
                            parameterCollection.Add(new StringParameter("SQLUSER", false));
                            parameterCollection.Add(new StringParameter("SQLPASSWORD", false));
                            parameterCollection.Add(new StringParameter("SQLTIMEOUT", false));
                            parameterCollection.Add(new BooleanParameter("REMOVEDB"));
                        }
                    }
                }
                try
                {
                    // Mapping happens before any view is set, so a mapping failure leaves the
                    // screen unchanged.
                    parameterCollection.Map(args);
                    ProgressView.CanCancel = false;
                    ViewContainer.SetView(new PassiveViewInit(BundleLog, this, commandAction));
                    ViewContainer.Load();
                    engine.Dispose();
                }
                catch (DuplicateParameterException dex)
                {
                    // A duplicate, missing required or undefined switch is logged and the engine
                    // is disposed without showing the progress view. Other exception types are not
                    // caught here.
                    BundleLog.LogException(dex);
                    engine.Dispose();
                }
                catch (MissingRequiredParameterException mrex)
                {
                    BundleLog.LogException(mrex);
                    engine.Dispose();
                }
                catch (UndefinedParameterException uex)
                {
                    BundleLog.LogException(uex);
                    engine.Dispose();
                }
            }
            else
            {
                // Install on a bundle that is already present logs the already-installed message;
                // any other action logs the invalid-parameters message.
                if (commandAction == LaunchAction.Install)
                {
                    BundleLog.LogMessage(Resources.AlreadyInstalled);
                }
                else
                {
                    BundleLog.LogMessage(Resources.InvalidParameters);
                }
                engine.Dispose();
            }
        }

        #endregion methods
    }
}
