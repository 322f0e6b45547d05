/*
 * Builds and shows the command-line help screen. Load fills a HelpModel's table, which maps switch
 * names to descriptions from the resources. Fixed switches come first, then switches that depend
 * on which views the configured UI tabs contain, then the closing fixed switches. The model is
 * handed to a HelpView, the progress view is made non-cancelable, the view container is loaded,
 * and the engine is disposed last.
 */
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Help.Full
{
    public class HelpStrategy : ViewStrategyBase
    {
        /// <summary>
        /// Holds the configured tabs and views; the types of those views decide which optional
        /// switches appear in the help table.
        /// </summary>
        private Customizations customizations;

        public HelpStrategy(IEngine engine, 
                            IViewContainer viewContainer, 
                            IExceptionView exceptionView, 
                            IProgressView progressView, 
                            ILog bundleLog, 
                            Customizations customizations,
                            IConditionContainer conditionContainer)
                            : base(engine,viewContainer,exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
        }

        #region methods
        public override void Load(string[] args = null)
        {
            var helpModel = new HelpModel 
            { 
                
                HeaderText = Resources.HelpHeader
            };

            #region Lic tableContent 

            // Rows follow insertion order: /s and /passive first, then the view-dependent switches
            // in tab and view order, then /allowreboot, /uninstall and /help.
            helpModel.TableContent.Add("/s", Resources.SilentParameterDescription + "\n" + Resources.ThisParameterDoesNotExpectAValue);
            helpModel.TableContent.Add("/passive", Resources.PassiveParameterDescription + " " + Resources.ThisParameterDoesNotExpectAValue);
            foreach (var tab in customizations.UIData.Tabs)
            {
                foreach (var view in tab.Views)
                {
                    // Only exact runtime types match, because GetType().Equals(typeof(...)) is
                    // false for subclasses, and a view of any other type adds nothing. A SQL
                    // connection view adds five database switches.
                    if (view.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        // The switch name is lowercased before the slash is added, so this entry's
                        // key is "/sqlserver".
                        helpModel.TableContent.Add("/" + "SQLSERVER".ToLower(), Resources.SqlServerParameterDescription);
                        helpModel.TableContent.Add("/" + "SQLUSER".ToLower(), Resources.SqlUserParameterDescription);
                        helpModel.TableContent.Add("/" + "SQLPASSWORD".ToLower(), Resources.SqlPasswordParameterDescription);
                        helpModel.TableContent.Add("/" + "SQLTIMEOUT".ToLower(), Resources.SqlTimeoutParameterDescription);
                        helpModel.TableContent.Add("/" + "REMOVEDB".ToLower(), Resources.RemoveDbParameterDescription);
                    }
                    else if(view.GetType().Equals(typeof(CustomPath)))
                    {
                        // CustomPath adds /pdir, ThirdPartyCustomPath adds /tpdir and CustomSite
                        // adds /sitename.
                        helpModel.TableContent.Add("/" + "PDIR".ToLower(), Resources.PdirParameterDescription);
                    }
                    else if(view.GetType().Equals(typeof(ThirdPartyCustomPath)))
                    {
                        helpModel.TableContent.Add("/" + "TPDIR".ToLower(), Resources.TPdirParameterDescription);
                    }
                    else if (view.GetType().Equals(typeof(CustomSite)))
                    {
                        helpModel.TableContent.Add("/" + "SITENAME".ToLower(), Resources.SitenameParameterDescription);
                    }
                    else if (view.GetType() == typeof(NetworkAdapterData))
                    {
                        // A network adapter view adds three switches: /netadaptername, /ipaddress
                        // and /macaddress.
                        helpModel.TableContent.Add("/" + "NETADAPTERNAME".ToLower(), Resources.NetworkAdapterNameParameterDescription);
                        helpModel.TableContent.Add("/" + "IPADDRESS".ToLower(), Resources.IpAddressParameterDescription);
                        helpModel.TableContent.Add("/" + "MACADDRESS".ToLower(), Resources.MacAddressParameterDescription);
                    }
                }
            }
            helpModel.TableContent.Add("/" + "ALLOWREBOOT".ToLower(), Resources.AllowRebootParameterDescription + " " + Resources.ThisParameterDoesNotExpectAValue);
            helpModel.TableContent.Add("/uninstall", Resources.UninstallParameterDescription + "\n" + Resources.ThisParameterDoesNotExpectAValue);
            helpModel.TableContent.Add("/help", Resources.HelpParameterDescription + " " + Resources.ThisParameterDoesNotExpectAValue);
            #endregion Lic tableContent

            // The table is complete before the view is created, so HelpView receives every row.
            ViewContainer.SetView(new HelpView(helpModel));

            ProgressView.CanCancel = false;

            ViewContainer.Load();

            // The engine is disposed only after the view container has been loaded.
            engine.Dispose();
        }

        #endregion methods
    }
}
