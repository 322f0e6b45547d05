/*
 * Reads the bootstrapper's XML data file and turns its entries into launch conditions,
 * prerequisite checks, a stop-service list, database infos and the tabbed view model of the setup
 * UI. Launch conditions are built per Type and routed into a shared ConditionContainer, whose
 * lists GetLaunchConditions hands back per install, uninstall or repair action. LoadConditions and
 * LoadUserInterface each parse the file on their own; any exception in either is logged and turned
 * into one failure condition added to all three action lists. Mode and BaseBundle are read during
 * LoadConditions, so they must be set before it runs for the stop-service and upgrade checks to
 * use them.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.LaunchConditions;
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.Properties;
using JALBERIO.Setup.Stick.SQL;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.PrerequisiteConditions;

namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// Holds the launch conditions for each action; Customizations fills the lists and callers read
    /// them back by action through GetLaunchConditions.
    /// </summary>
    public class ConditionContainer : IConditionContainer
    {
        public List<LaunchCondition> InstallLaunchConditions;
        public List<LaunchCondition> UninstallLaunchConditions;
        public List<LaunchCondition> RepairLaunchConditions;
        private readonly ILog log;
        public ConditionContainer(ILog log)
        {
            this.log = log;
            InstallLaunchConditions = new List<LaunchCondition>();
            UninstallLaunchConditions = new List<LaunchCondition>();
            RepairLaunchConditions = new List<LaunchCondition>();
        }

        /// <summary>
        /// Returns a new array copied from the matching list, so callers cannot change the stored
        /// list through it. Any action other than install, uninstall or repair gets an empty array,
        /// meaning no conditions apply.
        /// </summary>
        public LaunchCondition[] GetLaunchConditions(LaunchAction action)
        {
            switch (action)
            {
                case LaunchAction.Install:
                    return InstallLaunchConditions.ToArray();
                case LaunchAction.Uninstall:
                    return UninstallLaunchConditions.ToArray();
                case LaunchAction.Repair:
                    return RepairLaunchConditions.ToArray();
                default:
                    return new LaunchCondition[0];
            }
        }
    }
    
    public class Customizations : ICustomizations
    {
        public string BaseMarketName;
        public string MarketVersion;
        public string ProductLogoFile { get; }
        public string CompanyLogoFile { get; }

        /// <summary>
        /// PrerequisiteConditions and DatabaseInfos are never cleared, so loading conditions a
        /// second time appends a second set of entries.
        /// </summary>
        public IList<IPrerequisite> PrerequisiteConditions { get; } = new List<IPrerequisite>();
        /// <summary>
        /// Must be set before LoadConditions runs; when it is null, CompileStopServices produces a
        /// manager with no services.
        /// </summary>
        public SequenceType? Mode { get; set; }
        public List<DatabaseInfo> DatabaseInfos { get; } = new List<DatabaseInfo>();
        /// <summary>
        /// Starts true in the constructor and is only ever set to false, by LoadConditions on an
        /// unknown Type. Nothing sets it back, so one unrecognised entry on any load keeps it
        /// false.
        /// </summary>
        public bool AllLaunchConditionsIdentified { get; private set; }
        /// <summary>
        /// Stays null until CompileStopServices runs, which happens only when LoadConditions gets
        /// through all launch conditions and prerequisites without an exception.
        /// </summary>
        public StopServiceManager StopServiceManager { get; set; }
        /// <summary>
        /// The UpgradeNotSupportedPatchOrBuild case reads its Version; when it is null, that
        /// condition receives a null installed version.
        /// </summary>
        public IBundle BaseBundle;
        public UserInterfaceData UIData;

        /// <summary>
        /// Shared with the caller that created it, so conditions added here show up in the caller's
        /// container.
        /// </summary>
        private ConditionContainer conditionContainer;

        public Customizations(ConditionContainer conditionContainer)
        {
            this.conditionContainer = conditionContainer;
            ProductLogoFile = null;

            // Each logo is looked up in the application's base directory. The property stays null
            // when the file is missing, so consumers must handle null.
            string addPath = "ProductLogo.png";
            string path_ProductLogo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, addPath);
            if (File.Exists(path_ProductLogo))
            {
                ProductLogoFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, addPath);
            }

            CompanyLogoFile = null;

            string addPath1 = "CompanyLogo.png";
            string path_CompanyLogo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, addPath1);
            if (File.Exists(path_CompanyLogo))
            {
                CompanyLogoFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, addPath1);
            }

            BaseMarketName = null;
            MarketVersion = null;
            BaseBundle = null;
            AllLaunchConditionsIdentified = true;

            UIData = new UserInterfaceData();
        }

        /// <summary>
        /// The file is opened outside LoadConditions' try block, so a missing or unreadable file
        /// throws to the caller instead of becoming a failure condition.
        /// </summary>
        public void LoadLaunchConditions(ILog log, IEngine engine, bool silent)
        {
            IEnvironment environment = new CurrentEnvironment(log, engine);

            FileInfo fileInfo = new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml"));
            using (var stream = fileInfo.OpenRead())
            {
                LoadConditions(stream, log, engine, environment, silent);
            }
        }
        /// <summary>
        /// Encodes the supplied contents as UTF-8 into an in-memory stream and always passes silent
        /// as false. The environment comes from the caller rather than being created here.
        /// </summary>
        public void LoadLaunchConditions(string BootstrapperApplicationDataContents, ILog log, IEngine engine, IEnvironment environment)
        {
            using (var sr = new MemoryStream(Encoding.UTF8.GetBytes(BootstrapperApplicationDataContents)))
            {
                LoadConditions(sr, log, engine, environment, false);
            }
        }

        /// <summary>
        /// Launch conditions are read first, then prerequisites, then stop services and database
        /// infos, all from one parsed document. Anything thrown along the way, such as a missing
        /// attribute, unparsable number or bad version text, stops the remaining work, and entries
        /// already added stay in place.
        /// </summary>
        public void LoadConditions(Stream stream, ILog log, IEngine engine, IEnvironment environment, bool silent)
        {
            try
            {
                // The whole stream is parsed here, so malformed XML throws at this point and goes
                // to the catch.
                var xPathDocument = new XPathDocument(stream);
                var navigator = xPathDocument.CreateNavigator();

                var namespaceManager = new XmlNamespaceManager(navigator.NameTable);
                // Elements are matched only in this namespace; elements in another namespace, or
                // in none, are not found and are skipped without any message.
                namespaceManager.AddNamespace("p", "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                // Only direct children of the root with this name are visited, in document order,
                // which is also the order in which conditions are added.
                var nodeIterator = navigator.Select("/p:BootstrapperApplicationData/p:DynamiteLaunchCondition", namespaceManager);

                foreach (XPathNavigator node in nodeIterator)
                {
                    log.LogMessage("Adding launch condition " + GetAttribute(node, "Type"));
                    // Type is matched case-sensitively. A missing Type yields null, which falls to
                    // the default case.
                    switch (GetAttribute(node, "Type"))
                    {
                        case "NoRebootRequired":
                            AddLaunchCondition(new NoRebootRequired(log, engine), node);
                            break;
                        case "ProductNotAllowed":
                            AddLaunchCondition(new ProductNotInstalled(log, GetAttributeParameter(node, "Name")), node);
                            break;
                        case "MinimumWindowsVersion":
                            // The Version constructor needs text such as "6.1". Empty text from a
                            // missing parameter throws and ends the load in the catch.
                            AddLaunchCondition(new MinimumWindowsVersion(log, new Version(GetAttributeParameter(node, "MinimumVersion")), engine.BootstrapperStrings[GetAttributeParameter(node, "ExceptionMessageId")], environment), node);
                            break;
                        case "EvaluateCondition":
                            AddLaunchCondition(new EvaluateCondition(log, engine, GetAttributeParameter(node, "Condition"), (engine.BootstrapperStrings[GetAttributeParameter(node, "ExceptionMessageId")])), node);
                            break;
                        case "ServiceInExpectedState":
                            AddLaunchCondition(new ServiceInExpectedState(log, GetAttributeParameter(node, "ServiceName")), node);
                            break;
                        case "DnsNameLength":
                            // The Length parameter must be an integer; "15" gives a limit of 15,
                            // and anything else throws.
                            AddLaunchCondition(new DnsNameLength(log, environment, Int32.Parse(GetAttributeParameter(node, "Length"))), node);
                            break;
                        case "PreventOnDomainController":
                            AddLaunchCondition(new NoDomainControllerWindows(log, environment), node);
                            break;
                        case "PreventOnPersonalWindows":
                            AddLaunchCondition(new NoPersonalWindows(log, environment), node);
                            break;
                        case "PreventUpgradedWindows":
                            AddLaunchCondition(new PreventUpgradedWindows(log), node);
                            break;
                        case "PreventOn32BitOperatingSystem":
                            AddLaunchCondition(new PreventOn32BitOperatingSystem(log, environment), node);
                            break;
                        case "GarvevexDnsNameRequirement":
                            AddLaunchCondition(new GarvevexDnsNameRequirement(log, environment), node);
                            break;
                        case "GarvevexServerDnsNameRequirement":
                            AddLaunchCondition(new GarvevexServerDnsNameRequirement(log, environment), node);
                            break;
                        case "ProcessNotRunning":
                            AddLaunchCondition(new ProcessNotRunning(log, GetAttributeParameter(node, "ProcessName"), GetAttributeParameter(node, "DisplayName")), node);
                            break;
                        case "WindowsInstallerNotRunning":
                            AddLaunchCondition(new WindowsInstallerNotRunning(log), node);
                            break;
                        case "SufficientDiskSpace":
                            // InvariantCulture makes "1.5" parse as one and a half whatever
                            // decimal separator the machine's locale uses.
                            AddLaunchCondition(new SufficientDiskSpace(log, Double.Parse(GetAttributeParameter(node, "MinimumGbRequired"), CultureInfo.InvariantCulture), engine), node);
                            break;
                        case "SufficientRam":
                            AddLaunchCondition(new SufficientRam(log, Double.Parse(GetAttributeParameter(node, "MinimumGbRequired"), CultureInfo.InvariantCulture), engine), node);
                            break;
                        case "UpgradeNotSupportedPatchOrBuild":
                            // Compares the running bundle's version with BaseBundle's version;
                            // silent is passed to the condition unchanged.
                            Version exeVersion = engine.Bundle.Version;
                            Version installedVersion = BaseBundle?.Version;
                            AddLaunchCondition(new UpgradeNotSupportedPatchOrBuild(log, installedVersion, exeVersion, silent), node);
                            break;
                        case "VirtualizationIsEnabled":
                            AddLaunchCondition(new VirtualizationIsEnabled(log, environment), node);
                            break;
                        case "AreInstallerFilesSigned":
                            AddLaunchCondition(new AreInstallerFilesSigned(log, environment, engine, GetAttributeParameter(node, "InstallerFileNames")), node);
                            break;
                        default:
                            // Unknown types are not added to any list; only the flag records them.
                            log.LogMessage("Could not identify launch condition " + GetAttribute(node, "Type"));
                            AllLaunchConditionsIdentified = false;
                            break;
                    }
                }

                // Unknown prerequisite types fall to the default case and are dropped without
                // setting any flag, unlike unknown launch conditions.
                var prerequisitesIterator = navigator.Select("/p:BootstrapperApplicationData/p:DynamitePrerequisites", namespaceManager);
                foreach (XPathNavigator node in prerequisitesIterator)
                {
                    log.LogMessage("Adding prerequisite condition " + GetAttribute(node, "Type"));
                    switch (GetAttribute(node, "Type"))
                    {
                        case "SufficientDbSpace":
                            // Example: Databases "A;B" with GrowthPercentage "10" gives two
                            // requirements, A and B, each with 10. An empty Databases value gives
                            // one requirement with an empty name.
                            string[] dbNamesRequirements = GetAttributeParameter(node, "Databases").Split(';');

                            var growthPercentage = int.Parse(GetAttributeParameter(node, "GrowthPercentage"));

                            // Each prerequisite is built in a lambda: its class needs WPF to load, which
                            // Mono lacks, and this method must still compile there.
                            PrerequisiteConditions.Add(new Func<IPrerequisite>(() => new DbSizePrerequisite(engine,
                                                    dbNamesRequirements.Select(x => new DbSizeRequirement{ DbName = x, GrowthPercentage = growthPercentage }),
                                                    new SqlServerConnector(log), log))()
                                                        ); 

                            break;
                        case "PotentialFipsLock":
                            PrerequisiteConditions.Add(new Func<IPrerequisite>(() => new FipsLockPrerequisite(engine, new SqlServerConnector(log), log))());
                            break;
                        case "ConditionalMessage":
                            {
                                var condition = GetAttributeParameter(node, "Condition");
                                var messageId = GetAttributeParameter(node, "MessageId");
                                var stringReplacementDictionary = GetAttributeParameter(node, "MessageStringReplacementDictionary") ?? string.Empty;

                                // Only the exact lowercase "yes" turns HTML on; any other value,
                                // or no value, leaves it off.
                                var yesNoAttribue = GetAttributeParameter(node, "MessageContainsHtml");
                                var messageContainsHtml = false;
                                if (yesNoAttribue != null)
                                {
                                    messageContainsHtml = yesNoAttribue == "yes";
                                }

                                // The lambda is invoked at once, so the message text is looked up
                                // by id in the bootstrapper strings at load time.
                                PrerequisiteConditions.Add(new Func<IPrerequisite>(() => new ConditionalMessage(log,
                                                                                  engine,
                                                                                  condition,
                                                                                  engine.BootstrapperStrings[messageId],
                                                                                  stringReplacementDictionary,
                                                                                  messageContainsHtml))());
                            }
                            break;
                        default:
                            break;
                    }
                }

                // Stop services are compiled before database infos, so an exception in the first
                // skips the second.
                CompilePackageExtensions(navigator, namespaceManager, log);
            }
            catch (Exception e)
            {
                // The same failure object goes into all three lists, so every action's conditions
                // include it. Conditions added before the error remain in the lists.
                log.LogException(e);
                var failure = new TriggerFailure(log, Resources.CorruptSetupException);
                conditionContainer.InstallLaunchConditions.Add(failure);
                conditionContainer.UninstallLaunchConditions.Add(failure);
                conditionContainer.RepairLaunchConditions.Add(failure);
            }
        }

        private void CompilePackageExtensions(XPathNavigator root, XmlNamespaceManager namespaceManager, ILog log)
        {
            CompileStopServices(root, namespaceManager, log);
            CompileDatabaseInfos(root, namespaceManager, log);
        }

        /// <summary>
        /// Builds the StopServiceManager from StopService elements filtered by Mode. Every path
        /// that does not throw assigns a manager, which is empty when Mode is unset.
        /// </summary>
        private void CompileStopServices(XPathNavigator root, XmlNamespaceManager namespaceManager, ILog log)
        {
            if (!Mode.HasValue)
            {
                log.LogMessage("No mode set, skipping stop services");
                StopServiceManager = new StopServiceManager(new List<ServiceInformation>(), log);
                return;
            }

            log.LogMessage($"Compiling services to stop for mode: '{Mode}'");

            XPathNodeIterator stopServiceIterator = root.Select("/p:BootstrapperApplicationData/p:StopService", namespaceManager);
            IList<ServiceInformation> allServices = new List<ServiceInformation>();

            foreach (XPathNavigator node in stopServiceIterator)
            {
                // Name and Sequence are required. When one is missing, SelectSingleNode returns
                // null, the Value access throws, and the load ends in LoadConditions' catch.
                string name = node.SelectSingleNode("@Name").Value;
                int sequence = int.Parse(node.SelectSingleNode("@Sequence").Value);

                XPathNavigator executionNode = node.SelectSingleNode("@ExecuteOn");
                // A missing or empty ExecuteOn skips the service rather than applying it to every
                // mode.
                string executesOnString = executionNode != null ? executionNode.Value : string.Empty;
                if (string.IsNullOrEmpty(executesOnString))
                {
                    log.LogMessage("No ExecuteOn attribute found for service " + name + ", skipping");
                    continue;
                }
                // The value is a comma-separated list with no trimming, so "x, y" keeps the
                // leading space on its second entry before ShouldExecute compares the entries
                // against Mode.
                string[] executesOnArray = executesOnString.Split(',');

                ServiceInformation service = new ServiceInformation(name, sequence, executesOnArray);

                if (service.ShouldExecute(Mode))
                {
                    allServices.Add(service);
                }
            }

            // Logs each kept service as name and sequence, with entries joined by semicolons, for
            // example "SvcA,1;SvcB,2".
            log.LogMessage("Services to ensure are stopped: " + string.Join(";", allServices.Select((x) => $"{x.Name},{x.Sequence}").ToList()));

            StopServiceManager = new StopServiceManager(allServices, log);
        }

        /// <summary>
        /// Appends one DatabaseInfo per DatabaseName element, with no de-duplication by name or
        /// sequence.
        /// </summary>
        private void CompileDatabaseInfos(XPathNavigator root, XmlNamespaceManager namespaceManager, ILog log)
        {
            XPathNodeIterator dbNameInfosIterator = root.Select("/p:BootstrapperApplicationData/p:DatabaseName", namespaceManager);

            foreach (XPathNavigator node in dbNameInfosIterator)
            {
                string name = node.SelectSingleNode("@Name").Value;
                int sequence = int.Parse(node.SelectSingleNode("@Sequence").Value);
                // Only the integer 1 means true, so 0 or 2 mean false. A non-integer or missing
                // attribute throws.
                bool removedWhenChecked = (int.Parse(node.SelectSingleNode("@RemovedWhenChecked").Value) == 1) ? true : false;
                bool removedWhenUnchecked = (int.Parse(node.SelectSingleNode("@RemovedWhenUnchecked").Value) == 1) ? true : false;

                DatabaseInfos.Add(new DatabaseInfo(name, sequence, removedWhenChecked, removedWhenUnchecked));

            }
            log.LogMessage("DatabaseInfos : " + string.Join(";", DatabaseInfos.Select((x) => $"{x.Name},{x.Sequence},{x.RemovedWhenChecked},{x.RemovedWhenUnchecked}").ToList()));

        }


        // Helper methods.
        private static bool AttributeExists(XPathNavigator node, string attributeName)
        {
            if (node.SelectSingleNode("@" + attributeName) != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns null when the attribute is absent, and callers treat null as "not configured".
        /// </summary>
        private static string GetAttribute(XPathNavigator node, string attributeName)
        {
            XPathNavigator attribute = node.SelectSingleNode("@" + attributeName);
            if (!AttributeExists(node, attributeName))
            {
                return null;
            }

            return attribute.Value;
        }

        /// <summary>
        /// Parameters holds name:value pairs joined by '|'. Example: "Name:Foo|Length:15" returns
        /// "15" when asked for "Length" and string.Empty when asked for "Size". The first matching
        /// name wins, and only the text between the first and second colon is returned. A node with
        /// no Parameters attribute makes the Split throw, which the caller's catch turns into a
        /// failure condition.
        /// </summary>
        private static string GetAttributeParameter(XPathNavigator node, string parameterName)
        {
            string parameters = GetAttribute(node, "Parameters");
            var parameterArray = parameters.Split('|');
            foreach (var param in parameterArray)
            {
                var paramParts = param.Split(':');
                if (paramParts[0] == parameterName)
                {
                    return paramParts[1];
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// True only for the exact, case-sensitive "yes"; a missing attribute counts as false.
        /// </summary>
        private static bool GetYesNoAttribute(XPathNavigator node, string attributeName)
        {
            string attribute = GetAttribute(node, attributeName);
            if (attribute == null)
            {
                return false;
            }
            return attribute == "yes";
        }

        /// <summary>
        /// Install is opt-out: the condition joins the install list when OnInstall is "yes" or
        /// absent. Uninstall is opt-in and needs OnUninstall="yes". Example: OnInstall="no" with
        /// OnUninstall="yes" puts the condition on the uninstall list only. No condition from the
        /// file reaches the repair list; only the load-failure condition does.
        /// </summary>
        public void AddLaunchCondition(LaunchCondition condition, XPathNavigator node)
        {
            if (GetYesNoAttribute(node, "OnInstall") || !AttributeExists(node, "OnInstall"))
            {
                conditionContainer.InstallLaunchConditions.Add(condition);
            }
            if (GetYesNoAttribute(node, "OnUninstall"))
            {
                conditionContainer.UninstallLaunchConditions.Add(condition);
            }
        }

        /// <summary>
        /// Reads the same data file as LoadLaunchConditions. As there, the file is opened outside
        /// the try block, so a missing file throws to the caller.
        /// </summary>
        public void LoadUserInterface(ILog log, IEngine engine)
        {
            IEnvironment environment = new CurrentEnvironment(log, engine);

            FileInfo fileInfo = new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml"));
            using (var stream = fileInfo.OpenRead())
            {
                LoadUserInterface(stream, log, engine, environment);
            }
        }

        /// <summary>
        /// Builds one TabData per Tab element and attaches the views whose TabId equals the tab's
        /// Id. Within a tab, views follow a fixed order by element kind (custom path, third-party
        /// custom path, custom site, network adapter, Java packages, SQL connection, advanced
        /// features), not document order. Views whose TabId matches no tab are dropped.
        /// </summary>
        public void LoadUserInterface(Stream stream, ILog log, IEngine engine, IEnvironment environment)
        {
            try
            {
                var xPathDocument = new XPathDocument(stream);
                var navigator = xPathDocument.CreateNavigator();

                var namespaceManager = new XmlNamespaceManager(navigator.NameTable);
                namespaceManager.AddNamespace("p", "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                var tabIterator = navigator.Select("/p:BootstrapperApplicationData/p:Tab", namespaceManager);

                foreach (XPathNavigator tabNode in tabIterator)
                {
                    var tabId = GetAttribute(tabNode, "Id");
                    var tabNameId = GetAttribute(tabNode, "NameId");
                    // The tab title is the bootstrapper string whose id is the tab's NameId.
                    var tab = new TabData(engine.BootstrapperStrings[tabNameId]);
                    UIData.Tabs.Add(tab);

                    // Instantiate all the views associated with this tab. Determine which type of view and initialize any required data based on form XML config in BootStrapperApplicationData.xml.
                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:CustomPath", namespaceManager))
                    {
                        // GetAttribute returns null for a missing attribute on both sides, so a
                        // view with no TabId attaches to a tab with no Id.
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the CustomPath view and add it to the tab associated with the Custom path configuration node.
                            tab.Views.Add(new CustomPath());
                        }
                    }

                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:ThirdPartyCustomPath", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the ThirdPartyCustomPath view and add it to the tab associated with the third party custom path configuration node.
                            tab.Views.Add(new ThirdPartyCustomPath());
                        }
                    }

                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:CustomSite", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the CustomSite view and add it to the tab.
                            tab.Views.Add(new CustomSite());
                        }
                    }

                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:NetworkAdapter", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the Network Adapter view and add it to the tab associated with the Network Adapter node.
                            tab.Views.Add(new NetworkAdapterData());
                        }
                    }

                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:InstallJavaBasedPackages", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the Java view and add it to the tab associated with the java config node.
                            tab.Views.Add(new InstallJavaBasedPackagesData());
                        }
                    }


                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:SqlConnection", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // This Id links the SQL connection to its MinimumBuildForMajor
                            // elements through their SqlConnectionId.
                            var id = GetAttribute(viewNode, "Id");

                            var allow32BitSqlOn64BitOs = false;

                            if (GetAttribute(viewNode, "Allow32BitSqlOn64BitOs") != null)
                            {
                                // These flags are integers where only 1 means true. An absent
                                // attribute keeps the default, and non-integer text throws and
                                // ends the UI load.
                                allow32BitSqlOn64BitOs = int.Parse(GetAttribute(viewNode, "Allow32BitSqlOn64BitOs")) == 1;
                            }

                            // Stays 0 when the attribute is absent.
                            var minimumSqlVersion = 0;
                            if (GetAttribute(viewNode, "MinimumSqlVersion") != null)
                            {
                                minimumSqlVersion = int.Parse(GetAttribute(viewNode, "MinimumSqlVersion"));
                            }

                            var minimumBuildsForMajors = new Dictionary<int, int>();
                            // Example: two entries for this Id, Major 13 with Build 100 and Major
                            // 14 with Build 200, give {13:100, 14:200}. A repeated Major for the
                            // same connection makes Dictionary.Add throw, which ends the UI load
                            // in the catch.
                            foreach (XPathNavigator majorAndBuildViewNode in navigator.Select("/p:BootstrapperApplicationData/p:MinimumBuildForMajor", namespaceManager))
                            {
                                if (GetAttribute(majorAndBuildViewNode, "SqlConnectionId") == id)
                                {
                                    minimumBuildsForMajors.Add(int.Parse(GetAttribute(majorAndBuildViewNode, "Major")),
                                                     int.Parse(GetAttribute(majorAndBuildViewNode, "Build")));
                                }
                            }

                            var blockSqlExpress = false;
                            if (GetAttribute(viewNode, "BlockSqlExpress") != null)
                            {
                                blockSqlExpress = int.Parse(GetAttribute(viewNode, "BlockSqlExpress")) == 1;
                            }

                            var sqlVersion = new SqlVersionCompare(allow32BitSqlOn64BitOs, environment, minimumSqlVersion, minimumBuildsForMajors, blockSqlExpress);

                            var sqlConnectionViewData = new SQLConnectionViewData(sqlVersion);

                            if (GetAttribute(viewNode, "CanSelectServer") != null)
                            {
                                sqlConnectionViewData.CanSelectServer = int.Parse(GetAttribute(viewNode, "CanSelectServer")) == 1;
                            }

                            if (GetAttribute(viewNode, "InstallSqlExpress") != null)
                            {
                                sqlConnectionViewData.InstallSqlExpress = int.Parse(GetAttribute(viewNode, "InstallSqlExpress")) == 1;
                            }

                            if (GetAttribute(viewNode, "SqlBrowserServiceRequired") != null)
                            {
                                sqlConnectionViewData.SqlBrowserServiceRequired = int.Parse(GetAttribute(viewNode, "SqlBrowserServiceRequired")) == 1;
                            }

                            if (GetAttribute(viewNode, "TcpIpProtocolRequired") != null)
                            {
                                sqlConnectionViewData.TcpIpProtocolRequired = int.Parse(GetAttribute(viewNode, "TcpIpProtocolRequired")) == 1;
                            }

                            if (GetAttribute(viewNode, "Uninstall") != null)
                            {
                                sqlConnectionViewData.Uninstall = int.Parse(GetAttribute(viewNode, "Uninstall")) == 1;
                            }

                            if (GetAttribute(viewNode, "Remote") != null)
                            {
                                try
                                {
                                    // Parsed case-insensitively, by member name or number. A bad
                                    // value is only logged and Remote keeps its default, unlike
                                    // the integer flags, which abort the load.
                                    sqlConnectionViewData.Remote = (SQLConnectionViewData.RemoteType) Enum.Parse(typeof(SQLConnectionViewData.RemoteType), GetAttribute(viewNode, "Remote"), true);
                                }
                                catch
                                {
                                    log.LogMessage($"Could not parse SQLConnection Remote attribute.");
                                }

                            }

                            if (GetAttribute(viewNode, "CanInstallRemoteOrSqlExpress") != null)
                            {
                                sqlConnectionViewData.CanInstallRemoteOrSqlExpress = int.Parse(GetAttribute(viewNode, "CanInstallRemoteOrSqlExpress")) == 1;
                            }



                            tab.Views.Add(sqlConnectionViewData);
                        }
                    }

                    foreach (XPathNavigator viewNode in navigator.Select("/p:BootstrapperApplicationData/p:AdvancedFeatures", namespaceManager))
                    {
                        if (GetAttribute(viewNode, "TabId") == tabId)
                        {
                            // Create the Advanced Feature view and add it to the tab associated with the Advanced Features node.
                            tab.Views.Add(new AdvancedFeatureData());
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // UI configuration errors are reported through launch conditions, since the
                // failure is added to all three lists. Tabs built before the error stay in UIData.
                log.LogException(e);
                var failure = new TriggerFailure(log, Resources.CorruptSetupException);
                conditionContainer.InstallLaunchConditions.Add(failure);
                conditionContainer.UninstallLaunchConditions.Add(failure);
                conditionContainer.RepairLaunchConditions.Add(failure);
            }
        }
    }
}
