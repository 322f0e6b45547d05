/*
 * Reads the bundle's BootstrapperApplicationData.xml to build two things: launch conditions, which
 * are sorted into the install, uninstall and repair lists of the shared ConditionContainer, and
 * the per-tab view descriptions stored in UIData. Each loader has three overloads. The file
 * overload opens the XML beside the running assembly, the string overload copies the text into a
 * memory stream, and both feed the stream overload, which does the parsing. Both stream loaders
 * catch any error and answer it by adding one failure condition to all three container lists, so a
 * bad data file blocks every action instead of crashing the caller.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.LaunchConditions;
using JALBERIO.Setup.Stick.Properties;
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// Class that stores customizations of the Bootstrapper.
    /// </summary>
    public class Customizations
    {
        /// <summary>
        /// Full path of ProductLogo.png in the application base directory, or null when that file
        /// is absent at construction.
        /// </summary>
        public String ProductLogoFile { get; private set; }
        /// <summary>
        /// Full path of CompanyLogo.png in the application base directory, or null when that file
        /// is absent at construction.
        /// </summary>
        public String CompanyLogoFile { get; private set; }
        /// <summary>
        /// Starts true and is cleared when any DynamiteLaunchCondition has a Type the loader does
        /// not recognise; nothing sets it back to true, so one unknown entry leaves it false.
        /// </summary>
        public bool AllLaunchConditionsIdentified { get; private set; }
        /// <summary>
        /// BaseMarketName, MarketVersion and BaseBundle start null and are assigned later by
        /// DynamiteApplication, which reads them when it builds its base-bundle condition.
        /// </summary>
        public string BaseMarketName;
        public string MarketVersion;
        public IBundle BaseBundle;
        /// <summary>
        /// LoadUserInterface appends tabs here and never clears the list, so loading twice adds the
        /// same tabs again.
        /// </summary>
        public UserInterfaceData UIData;

        /// <summary>
        /// Shared with DynamiteApplication, which adds its own conditions to the same lists; every
        /// condition this class loads ends up here.
        /// </summary>
        private ConditionContainer conditionContainer;

        /// <summary>
        /// Creates a new instance of the customizations class.
        /// </summary>
        /// <param name="conditionContainer">The condition container.</param>
        public Customizations(ConditionContainer conditionContainer)
        {
            this.conditionContainer = conditionContainer;

            ProductLogoFile = null;
            // Both logos are probed once, here; a file that appears after construction is not
            // picked up.
            if (File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProductLogo.png")))
            {
                ProductLogoFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProductLogo.png");
            }

            CompanyLogoFile = null;
            if (File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CompanyLogo.png")))
            {
                CompanyLogoFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CompanyLogo.png");
            }

            BaseMarketName = null;
            MarketVersion = null;
            BaseBundle = null;

            AllLaunchConditionsIdentified = true;

            UIData = new UserInterfaceData();
        }

        /// <summary>
        /// Loads the launch conditions from the BootstrapperApplicationData.xml file.
        /// </summary>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The Bootstrapper engine.</param>
        public void LoadLaunchConditions(ILog log, IEngine engine)
        {
            // A new environment wrapper is built on each call and handed to the conditions that
            // take one.
            IEnvironment environment = new CurrentEnvironment(log, engine);

            FileInfo info = new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml"));
            // OpenRead throws if the data file is missing; that happens before the stream
            // overload's try block, so the exception reaches the caller instead of becoming a
            // failure condition.
            using (FileStream fs = info.OpenRead())
            {
                LoadLaunchConditions(fs, log, engine, environment);
            }
        }

        /// <summary>
        /// Loads the launch conditions from a string.
        /// </summary>
        /// <param name="BootstrapperApplicationDataContents">The XML string.</param>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The Bootstrapper engine.</param>
        /// <param name="environment">The environment class.</param>
        public void LoadLaunchConditions(string BootstrapperApplicationDataContents, ILog log, IEngine engine, IEnvironment environment)
        {
            using (MemoryStream stream = new MemoryStream())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                // Flush pushes the buffered text into the memory stream, and the rewind makes the
                // XML reader start at the first byte; without either, the reader would see an
                // empty or partial document.
                writer.Write(BootstrapperApplicationDataContents);
                writer.Flush();
                stream.Position = 0;

                LoadLaunchConditions(stream, log, engine, environment);
            }
        }
        
        /// <summary>
        /// Loads the launch conditions from a Stream.
        /// </summary>
        /// <param name="stream">The stream to read the launch conditions from.</param>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The Bootstrapper engine.</param>
        /// <param name="environment">The environment class.</param>
        public void LoadLaunchConditions(Stream stream, ILog log, IEngine engine, IEnvironment environment)
        {
            // Malformed XML, bad Version or integer text, and missing parameters all land in the
            // catch; conditions added before the failing entry stay in the lists, and later
            // entries are not read.
            try
            {
                // Parse the bootstrapper data
                XPathDocument document = new XPathDocument(XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));
                XPathNavigator navigator = document.CreateNavigator();

                XmlNamespaceManager manager = new XmlNamespaceManager(navigator.NameTable);
                // The elements live in this namespace, so every XPath step needs the p prefix or
                // it matches nothing.
                manager.AddNamespace("p", @"http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                // Get the list of launch conditions
                foreach (XPathNavigator node in navigator.Select("/p:BootstrapperApplicationData/p:DynamiteLaunchCondition", manager))
                {
                    log.LogMessage("Adding launch condition " + GetAttribute(node, "Type"));
                                        
                    // Type picks the condition class; elements are handled in document order, and
                    // each one adds its conditions through AddLaunchCondition, which reads
                    // OnInstall and OnUninstall from the same element.
                    switch (GetAttribute(node, "Type"))
                    {
                        case "NoRebootRequired":
                            this.AddLaunchCondition(new NoRebootRequired(log, engine), node);
                            break;

                        case "ProductNotAllowed":
                            // Fail if the product is installed
                            this.AddLaunchCondition(new ProductNotInstalled(log, GetAttributeParameter(node, "Name")), node);
                            break;
                        // Parameters must carry MinimumVersion and ExceptionMessageId; a missing
                        // MinimumVersion yields an empty string, which the Version constructor
                        // rejects, sending control to the catch.
                        case "MinimumWindowsVersion":
                            // Fail if the operating system is lower than the required version
                            this.AddLaunchCondition(new MinimumWindowsVersion(log, new Version(GetAttributeParameter(node, "MinimumVersion")), engine.BootstrapperStrings[GetAttributeParameter(node, "ExceptionMessageId")], environment), node);
                            break;
                        case "EvaluateCondition":
                            // Fail if the specified condition evaluates to false
                            this.AddLaunchCondition(new EvaluateCondition(log, engine, GetAttributeParameter(node, "Condition"), engine.BootstrapperStrings[GetAttributeParameter(node, "ExceptionMessageId")]), node);
                            break;
                        case "ServiceInExpectedState":
                            // Fail if the specified service is disabled or deleted
                            this.AddLaunchCondition(new ServiceInExpectedState(log, GetAttributeParameter(node, "ServiceName")), node);
                            break;

                        case "DnsNameLength":
                            // Length must be integer text: for Parameters "Length:15" the
                            // condition receives 15, while a missing entry gives an empty string
                            // and Int32.Parse throws.
                            this.AddLaunchCondition(new DnsNameLength(log, environment, Int32.Parse(GetAttributeParameter(node, "Length"))), node);
                            break;
                        // This Type expands to two conditions that share the element's OnInstall
                        // and OnUninstall flags; the next case works the same way.
                        case "RequireSP1IfWinNT6.1":
                            this.AddLaunchCondition(new PreventWin2008R2WithoutSP1(log, environment), node);
                            this.AddLaunchCondition(new PreventWin7WithoutSP1(log, environment), node);
                            break;
                        case "RequireUpdate1IfWinNT6.3":
                            this.AddLaunchCondition(new PreventWin2012R2WithoutUpdate1(log, environment), node);
                            this.AddLaunchCondition(new PreventWin81WithoutUpdate1(log, environment), node);
                            break;
                        case "PreventOnDomainController":
                            this.AddLaunchCondition(new NoDomainControllerWindows(log, environment), node);
                            break;
                        case "PreventOnPersonalWindows":
                            this.AddLaunchCondition(new NoPersonalWindows(log, environment), node);
                            break;
                        case "PreventUpgradedWindows":
                            this.AddLaunchCondition(new PreventUpgradedWindows(log), node);
                            break;
                        case "PreventOn32BitOperatingSystem":
                            this.AddLaunchCondition(new PreventOn32BitOperatingSystem(log, environment), node);
                            break;
						case "GarvevexDnsNameRequirement":
                            this.AddLaunchCondition(new GarvevexDnsNameRequirement(log, environment), node);
                            break;
						case "GarvevexServerDnsNameRequirement":
                            this.AddLaunchCondition(new GarvevexServerDnsNameRequirement(log, environment), node);
                            break;
                        case "ProcessNotRunning":
                            // A missing ProcessName or DisplayName is passed on as an empty
                            // string, not treated as an error.
                            this.AddLaunchCondition(new ProcessNotRunning(log, GetAttributeParameter(node, "ProcessName"), GetAttributeParameter(node, "DisplayName")), node);
                            break;
                        case "WindowsInstallerNotRunning":
                            this.AddLaunchCondition(new WindowsInstallerNotRunning(log), node);
                            break;

                        // An unknown Type is logged and skipped, and loading continues with the
                        // next element.
                        default:
                            log.LogMessage("Could not identify launch condition " + GetAttribute(node, "Type"));
                            AllLaunchConditionsIdentified = false;
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                // One TriggerFailure instance carrying the corrupt-setup message is placed in all
                // three lists, so install, uninstall and repair all see it.
                log.LogException(ex);

                TriggerFailure launchCondition = new TriggerFailure(log, Resources.CorruptSetupException);
                conditionContainer.InstallLaunchConditions.Add(launchCondition);
                conditionContainer.UninstallLaunchConditions.Add(launchCondition);
                conditionContainer.RepairLaunchConditions.Add(launchCondition);
            }
        }

        /// <summary>
        /// Tells an absent attribute apart from one that is present with an empty value.
        /// </summary>
        private static bool AttributeExists(XPathNavigator node, string attributeName)
        {
            if (node.SelectSingleNode("@" + attributeName) != null)
                return true;
            return false;
        }

        /// <summary>
        /// Returns the attribute's text, or null when the element lacks it; callers test for null
        /// to apply their defaults.
        /// </summary>
        private static string GetAttribute(XPathNavigator node, string attributeName)
        {
            XPathNavigator attributeNode = node.SelectSingleNode("@" + attributeName);
            if (!AttributeExists(node, attributeName))
                return null;

            return attributeNode.Value;
        }

        /// <summary>
        /// Parameters holds Name:Value pairs joined by '|'. For
        /// "MinimumVersion:6.2|ExceptionMessageId:Msg" and the name "MinimumVersion", the first
        /// piece splits into "MinimumVersion" and "6.2", and "6.2" is returned. Only the text
        /// between the first and second ':' comes back, the first match wins, and an unknown name
        /// gives String.Empty. A missing Parameters attribute makes Split run on null, and a
        /// matching piece without ':' fails on index 1; both end in the loader's catch.
        /// </summary>
        private static string GetAttributeParameter(XPathNavigator node, string parameterName)
        {
            string[] parameters = GetAttribute(node, "Parameters").Split(new char[] { '|' });

            foreach (string s in parameters)
                if (s.Split(new char[] { ':' })[0] == parameterName)
                    return s.Split(new char[] { ':' })[1];

            return String.Empty;
        }

        /// <summary>
        /// True only for the exact, case-sensitive text "yes"; an absent attribute, "no", "Yes" or
        /// anything else gives false.
        /// </summary>
        private static bool GetYesNoAttribute(XPathNavigator node, string attributeName)
        {
            String val = GetAttribute(node, attributeName);
            if (val == null)
                return false;
            return (val == "yes");
        }

        /// <summary>
        /// Add a launch condition to the Condition Container.
        /// </summary>
        /// <param name="condition">The launch condition to add.</param>
        /// <param name="node">The XPath node that defines the launch condition to be added to the condition container.</param>
        public void AddLaunchCondition(LaunchCondition condition, XPathNavigator node)
        {
            // OnInstall defaults to included: the condition joins the install list when the
            // attribute is "yes" or missing, so only an explicit other value keeps it out.
            // OnUninstall defaults the other way and needs an explicit "yes". Nothing here adds to
            // the repair list.
            if ((GetYesNoAttribute(node, "OnInstall")) || (!AttributeExists(node, "OnInstall")))
            {
                conditionContainer.InstallLaunchConditions.Add(condition);
            }
            if (GetYesNoAttribute(node, "OnUninstall"))
            {
                conditionContainer.UninstallLaunchConditions.Add(condition);
            }
        }

        /// <summary>
        /// Loads the user interface settings from the BootstrapperApplicationData.xml file.
        /// </summary>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The engine.</param>
        public void LoadUserInterface(ILog log, IEngine engine)
        {
            // Parses the data file a second time, independently of LoadLaunchConditions; a missing
            // file throws to the caller here as well.
            IEnvironment environment = new CurrentEnvironment(log, engine);

            FileInfo info = new FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BootstrapperApplicationData.xml"));
            using (FileStream fs = info.OpenRead())
            {
                LoadUserInterface(fs, log, engine, environment);
            }
        }

        /// <summary>
        /// Loads the user interface settings from an XML string
        /// </summary>
        /// <param name="xmlString">The XML string.</param>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The engine.</param>
        /// <param name="environment">The environment class.</param>
        public void LoadUserInterface(string xmlString, ILog log, IEngine engine, IEnvironment environment)
        {
            using (MemoryStream stream = new MemoryStream())
            using (StreamWriter writer = new StreamWriter(stream))
            {
                // Flush and rewind for the same reason as in the string overload of
                // LoadLaunchConditions.
                writer.Write(xmlString);
                writer.Flush();
                stream.Position = 0;

                LoadUserInterface(stream, log, engine, environment);
            }
        }

        /// <summary>
        /// Load the user interface descriptions from an XML node.
        /// </summary>
        /// <param name="stream">The stream to read the user interface settings from.</param>
        /// <param name="log">The log to record events to.</param>
        /// <param name="engine">The engine.</param>
        /// <param name="environment">The environment class.</param>
        public void LoadUserInterface(Stream stream, ILog log, IEngine engine, IEnvironment environment)
        {
            // An exception below ends the load, including one from the Int32.Parse calls on flag
            // attributes or from a duplicate Major. Tabs and views added before it stay in UIData.
            try
            {
                // Parse the bootstrapper data
                XPathDocument document = new XPathDocument(XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));
                XPathNavigator navigator = document.CreateNavigator();

                XmlNamespaceManager manager = new XmlNamespaceManager(navigator.NameTable);
                manager.AddNamespace("p", @"http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData");

                // Get the list of tabs
                foreach (XPathNavigator node in navigator.Select("/p:BootstrapperApplicationData/p:Tab", manager))
                {
                    // Id links views to this tab; NameId is looked up in the engine's strings to
                    // give the tab's caption.
                    string tabId = GetAttribute(node, "Id");
                    string nameId = GetAttribute(node, "NameId");

                    var tabData = new TabData(engine.BootstrapperStrings[nameId]);
                    this.UIData.Tabs.Add(tabData);

                    // Add tab views
                    foreach (var viewNode in navigator.Select("/p:BootstrapperApplicationData/p:CustomPath", manager))
                    {
                        // Each view kind is found by scanning every element of that kind in the
                        // whole document and keeping those whose TabId equals this tab's Id. Views
                        // therefore come grouped by kind in the order CustomPath, CustomSite,
                        // SqlConnection, MARS, not in document order. A view whose TabId matches
                        // no tab is never added, and a tab without an Id picks up views that also
                        // lack TabId, since both sides are null.
                        if (GetAttribute(viewNode as XPathNavigator, "TabId") == tabId)
                        {
                            // CustomPath and CustomSite views take no settings from the element;
                            // only their tab and their position come from the data.
                            tabData.Views.Add(new CustomPath());
                        }
                    }

                    foreach (var viewNode in navigator.Select("/p:BootstrapperApplicationData/p:CustomSite", manager))
                    {
                        if (GetAttribute(viewNode as XPathNavigator, "TabId") == tabId)
                        {
                            tabData.Views.Add(new CustomSite());
                        }
                    }

                    foreach (var viewNode in navigator.Select("/p:BootstrapperApplicationData/p:SqlConnection", manager))
                    {
                        if (GetAttribute(viewNode as XPathNavigator, "TabId") == tabId)
                        {
                            // This Id is matched against the SqlConnectionId of the
                            // MinimumBuildForMajor elements below.
                            string id = GetAttribute(viewNode as XPathNavigator, "Id");

                            bool allow32BitSqlOn64BitOs = false;
                            int minimumSqlVersion = 0;
                            Dictionary<int, int> minimumBuildForMajor = new Dictionary<int, int>();

                            // Flag attributes are optional. When present they must be integer text
                            // and count as true only when equal to 1, so "2" gives false and "yes"
                            // throws FormatException into the outer catch.
                            if (GetAttribute(viewNode as XPathNavigator, "Allow32BitSqlOn64BitOs") != null)
                            {
                                allow32BitSqlOn64BitOs = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "Allow32BitSqlOn64BitOs")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "MinimumSqlVersion") != null)
                            {
                                minimumSqlVersion = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "MinimumSqlVersion"));
                            }

                            // Collects the minimum builds for this connection, keyed by major
                            // version: Major "11" with Build "3000" adds an entry mapping 11 to
                            // 3000. A second entry with the same Major for the same connection
                            // makes Dictionary.Add throw.
                            foreach (var versionNode in navigator.Select("/p:BootstrapperApplicationData/p:MinimumBuildForMajor", manager))
                            {
                                if (GetAttribute(versionNode as XPathNavigator, "SqlConnectionId") == id)
                                {
                                    minimumBuildForMajor.Add(Int32.Parse(GetAttribute(versionNode as XPathNavigator, "Major")), Int32.Parse(GetAttribute(versionNode as XPathNavigator, "Build")));
                                }
                            }

                            // The version rules are fixed in the comparer before the view data
                            // exists; the remaining flags are set on the view afterwards and keep
                            // what the constructor gave them when absent.
                            var sqlConnectionViewData = new SQLConnectionViewData(new SqlVersionCompare(allow32BitSqlOn64BitOs, environment, minimumSqlVersion, minimumBuildForMajor));

                            if (GetAttribute(viewNode as XPathNavigator, "CanSelectServer") != null)
                            {
                                sqlConnectionViewData.CanSelectServer = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "CanSelectServer")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "InstallSqlExpress") != null)
                            {
                                sqlConnectionViewData.InstallSqlExpress = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "InstallSqlExpress")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "SqlBrowserServiceRequired") != null)
                            {
                                sqlConnectionViewData.SqlBrowserServiceRequired = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "SqlBrowserServiceRequired")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "TcpIpProtocolRequired") != null)
                            {
                                sqlConnectionViewData.TcpIpProtocolRequired = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "TcpIpProtocolRequired")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "Uninstall") != null)
                            {
                                sqlConnectionViewData.Uninstall = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "Uninstall")) == 1;
                            }                            
                            if (GetAttribute(viewNode as XPathNavigator, "Remote") != null)
                            {
                                try
                                {
                                    // Remote is matched case-insensitively against the RemoteType
                                    // names; a value that does not parse is only logged, Remote
                                    // keeps its earlier value, and the view is still added.
                                    sqlConnectionViewData.Remote = (SQLConnectionViewData.RemoteType)Enum.Parse(typeof(SQLConnectionViewData.RemoteType), GetAttribute(viewNode as XPathNavigator, "Remote"), true);
                                }
                                catch
                                {
                                    log.LogMessage("Could not parse SQLConnection Remote attribute.");
                                }
                            }

                            tabData.Views.Add(sqlConnectionViewData);
                        }
                    }

                    foreach (var viewNode in navigator.Select("/p:BootstrapperApplicationData/p:MARS", manager))
                    {
                        if (GetAttribute(viewNode as XPathNavigator, "TabId") == tabId)
                        {
                            // MARS reads the same two version attributes, but its build map stays
                            // empty because no MinimumBuildForMajor elements are consulted here.
                            bool allow32BitSqlOn64BitOs = false;
                            int minimumSqlVersion = 0;
                            Dictionary<int, int> minimumBuildForMajor = new Dictionary<int, int>();

                            if (GetAttribute(viewNode as XPathNavigator, "Allow32BitSqlOn64BitOs") != null)
                            {
                                allow32BitSqlOn64BitOs = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "Allow32BitSqlOn64BitOs")) == 1;
                            }
                            if (GetAttribute(viewNode as XPathNavigator, "MinimumSqlVersion") != null)
                            {
                                minimumSqlVersion = Int32.Parse(GetAttribute(viewNode as XPathNavigator, "MinimumSqlVersion"));
                            }

                            var sqlVersionCompare = new SqlVersionCompare(allow32BitSqlOn64BitOs, environment, minimumSqlVersion, minimumBuildForMajor);
                            var marsConnectionViewData = new MarsConnectionViewData(sqlVersionCompare);
                            tabData.Views.Add(marsConnectionViewData);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.LogException(ex);

                // A UI data error is handled like a launch condition error: the same failure
                // condition goes into all three lists, so a bad tab definition affects every
                // action.
                TriggerFailure launchCondition = new TriggerFailure(log, Resources.CorruptSetupException);
                conditionContainer.InstallLaunchConditions.Add(launchCondition);
                conditionContainer.UninstallLaunchConditions.Add(launchCondition);
                conditionContainer.RepairLaunchConditions.Add(launchCondition);
            }
        }
    }
}
