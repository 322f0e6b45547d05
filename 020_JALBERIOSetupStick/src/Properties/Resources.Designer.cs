namespace JALBERIO.Setup.Stick.Properties {
    /// <summary>
    ///   Une classe de ressources fortement typées destinée, entre autres, à la consultation des chaînes localisées.
    /// </summary>
    // Cette classe a été générée automatiquement par la classe StronglyTypedResourceBuilder
    // à l'aide d'un outil, tel que ResGen ou Visual Studio.
    // Pour ajouter ou supprimer un membre, modifiez votre fichier .ResX, puis réexécutez ResGen
    // avec l'option /str ou régénérez votre projet VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("JALBERIO.Setup.Stick.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Remplace la propriété CurrentUICulture du thread actuel pour toutes
        ///   les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;JALBERIOEvents&gt;2&lt;/JALBERIOEvents&gt;&lt;SqlAgent&gt;0&lt;/SqlAgent&gt;&lt;JALBERIOAuditTrails&gt;0&lt;/JALBERIOAuditTrails&gt;&lt;JALBERIOReportingDB&gt;1&lt;/JALBERIOReportingDB&gt;&lt;JALBERIOHistorianDB&gt;2&lt;/JALBERIOHistorianDB&gt;&lt;JALBERIOItemAnnotation&gt;0&lt;/JALBERIOItemAnnotation&gt;.
        /// </summary>
        public static string ActionQueueSCT {
            get {
                return ResourceManager.GetString("ActionQueueSCT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The {0} feature requires the full set of Garvevex Server software components..
        /// </summary>
        public static string AddonRequiresBundle {
            get {
                return ResourceManager.GetString("AddonRequiresBundle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à JALBERIO ADF Advanced Applications (ADF Reporting and Garvevex Fault Triage).
        /// </summary>
        public static string AdvancedFeatures {
            get {
                return ResourceManager.GetString("AdvancedFeatures", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Uninstalling JALBERIO ADF packages might affect other products that have common dependencies with these packages..
        /// </summary>
        public static string AdvancedFeaturesUninstallWarning {
            get {
                return ResourceManager.GetString("AdvancedFeaturesUninstallWarning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Installing or upgrading JALBERIO ADF packages might affect other products that have common dependencies with these packages..
        /// </summary>
        public static string AdvancedFeaturesWarning {
            get {
                return ResourceManager.GetString("AdvancedFeaturesWarning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Applying {0}.
        /// </summary>
        public static string ApplyingPackage {
            get {
                return ResourceManager.GetString("ApplyingPackage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Browse....
        /// </summary>
        public static string BrowseButtonText {
            get {
                return ResourceManager.GetString("BrowseButtonText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cancel.
        /// </summary>
        public static string Cancel {
            get {
                return ResourceManager.GetString("Cancel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Canceling....
        /// </summary>
        public static string Cancelling {
            get {
                return ResourceManager.GetString("Cancelling", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Users folder generated directories cannot be selected..
        /// </summary>
        public static string CannotSelectUsersFolder {
            get {
                return ResourceManager.GetString("CannotSelectUsersFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server {0} Configuration Tool.
        /// </summary>
        public static string CCT_DB {
            get {
                return ResourceManager.GetString("CCT_DB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Command Line Parameters.
        /// </summary>
        public static string CommandLineParameters {
            get {
                return ResourceManager.GetString("CommandLineParameters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Confirm Password.
        /// </summary>
        public static string ConfirmPassword {
            get {
                return ResourceManager.GetString("ConfirmPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Continue.
        /// </summary>
        public static string Continue {
            get {
                return ResourceManager.GetString("Continue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The setup executable is corrupt..
        /// </summary>
        public static string CorruptSetupException {
            get {
                return ResourceManager.GetString("CorruptSetupException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à No configured SQL Server Reporting Services instance found!.
        /// </summary>
        public static string CouldNotFindDefaultSsrs {
            get {
                return ResourceManager.GetString("CouldNotFindDefaultSsrs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à None.
        /// </summary>
        public static string DatabasesRemovedNone {
            get {
                return ResourceManager.GetString("DatabasesRemovedNone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;B&gt;DATABASE REMOVAL CHECKLIST&lt;/B&gt;.
        /// </summary>
        public static string DatabaseTooltipHeader {
            get {
                return ResourceManager.GetString("DatabaseTooltipHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All the databases associated with this selected SQL server instance will be removed.
        /// </summary>
        public static string DatabaseTooltipNoDatabasesWillRemain {
            get {
                return ResourceManager.GetString("DatabaseTooltipNoDatabasesWillRemain", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The following databases will be removed:.
        /// </summary>
        public static string DatabaseTooltipSubHeader {
            get {
                return ResourceManager.GetString("DatabaseTooltipSubHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select database size options below.
        /// </summary>
        public static string DbSizePrerequisite {
            get {
                return ResourceManager.GetString("DbSizePrerequisite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Description.
        /// </summary>
        public static string Description {
            get {
                return ResourceManager.GetString("Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Detected.
        /// </summary>
        public static string Detected {
            get {
                return ResourceManager.GetString("Detected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à DISM feature activation failed..
        /// </summary>
        public static string DismSourcesException {
            get {
                return ResourceManager.GetString("DismSourcesException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Supplied DNS Name is too long. Shorten length of Machine DNS Name..
        /// </summary>
        public static string DnsNameLengthException {
            get {
                return ResourceManager.GetString("DnsNameLengthException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must install Microsoft .NET Framework 4.6.1 or higher to run this release of Garvevex Server..
        /// </summary>
        public static string DotNet461Required {
            get {
                return ResourceManager.GetString("DotNet461Required", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Failed to download {0}..
        /// </summary>
        public static string DownloadException {
            get {
                return ResourceManager.GetString("DownloadException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Downloading .
        /// </summary>
        public static string Downloading {
            get {
                return ResourceManager.GetString("Downloading", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Path specified is not a valid drive!.
        /// </summary>
        public static string DriveNotReady {
            get {
                return ResourceManager.GetString("DriveNotReady", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à More than one value specified for Parameter {0}!.
        /// </summary>
        public static string DuplicateParameterException {
            get {
                return ResourceManager.GetString("DuplicateParameterException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An item with the same key has already been added..
        /// </summary>
        public static string DuplicateParameterInCollection {
            get {
                return ResourceManager.GetString("DuplicateParameterInCollection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enable Split Install.
        /// </summary>
        public static string EnableSplitInstall {
            get {
                return ResourceManager.GetString("EnableSplitInstall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enable SQL Browser.
        /// </summary>
        public static string EnableSqlBrowser {
            get {
                return ResourceManager.GetString("EnableSqlBrowser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter Database Name.
        /// </summary>
        public static string EnterDatabaseName {
            get {
                return ResourceManager.GetString("EnterDatabaseName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter Instance Name&gt;.
        /// </summary>
        public static string EnterInstanceName {
            get {
                return ResourceManager.GetString("EnterInstanceName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter STRONG PASSWORD....
        /// </summary>
        public static string EnterPassword {
            get {
                return ResourceManager.GetString("EnterPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SCT archive&gt;.
        /// </summary>
        public static string EnterSctArchiveName {
            get {
                return ResourceManager.GetString("EnterSctArchiveName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter SQL Credentials.
        /// </summary>
        public static string EnterSqlCredentials {
            get {
                return ResourceManager.GetString("EnterSqlCredentials", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter dba&gt;.
        /// </summary>
        public static string EnterUsername {
            get {
                return ResourceManager.GetString("EnterUsername", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An error has occured determining actions needed for install..
        /// </summary>
        public static string ErrorPlanningPackages {
            get {
                return ResourceManager.GetString("ErrorPlanningPackages", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An exception occured.
        /// </summary>
        public static string ExceptionOccured {
            get {
                return ResourceManager.GetString("ExceptionOccured", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Execution complete..
        /// </summary>
        public static string ExecutionComplete {
            get {
                return ResourceManager.GetString("ExecutionComplete", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Another instance of Setup.Stick is running. Only one instance can be executed at a time..
        /// </summary>
        public static string ExistingInstanceRunning {
            get {
                return ResourceManager.GetString("ExistingInstanceRunning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Failed to execute {0}.
        /// </summary>
        public static string FailedToExecute {
            get {
                return ResourceManager.GetString("FailedToExecute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Facility Database.
        /// </summary>
        public static string FDB_Control {
            get {
                return ResourceManager.GetString("FDB_Control", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Finish.
        /// </summary>
        public static string Finish {
            get {
                return ResourceManager.GetString("Finish", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à FIPS Compliant Encryption Only.
        /// </summary>
        public static string FIPSLockWarningLine1 {
            get {
                return ResourceManager.GetString("FIPSLockWarningLine1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The installed Operating System supports FIPS-compliant encryption only..
        /// </summary>
        public static string FIPSLockWarningLine2 {
            get {
                return ResourceManager.GetString("FIPSLockWarningLine2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server defaults to &quot;FIPS Encryption On&quot; and must be correctly configured for .Net security for FIPS-compliance that is not supported by this setup.
        /// </summary>
        public static string FIPSLockWarningLine2a {
            get {
                return ResourceManager.GetString("FIPSLockWarningLine2a", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Refer to Server Installation section in Garvevex Server Advanced Site and Application Manager Guide (LIT-12012355)..
        /// </summary>
        public static string FIPSLockWarningLine2b {
            get {
                return ResourceManager.GetString("FIPSLockWarningLine2b", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Intializing.
        /// </summary>
        public static string Initializing {
            get {
                return ResourceManager.GetString("Initializing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Install Advanced Features Locally.
        /// </summary>
        public static string InstallAdvancedFeaturesLocally {
            get {
                return ResourceManager.GetString("InstallAdvancedFeaturesLocally", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à My SQL server is standalone..
        /// </summary>
        public static string InstallAdvancedFeaturesStandalone {
            get {
                return ResourceManager.GetString("InstallAdvancedFeaturesStandalone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Install Advanced Features on SQL Server.
        /// </summary>
        public static string InstallAdvancedFeaturesWindows {
            get {
                return ResourceManager.GetString("InstallAdvancedFeaturesWindows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Installed successfully.
        /// </summary>
        public static string InstalledSuccessfully {
            get {
                return ResourceManager.GetString("InstalledSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Install Garvevex Category Administrator.
        /// </summary>
        public static string InstallJavaUI {
            get {
                return ResourceManager.GetString("InstallJavaUI", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Category Administrator (MCA).
        /// </summary>
        public static string InstallJavaUITooltipHeader {
            get {
                return ResourceManager.GetString("InstallJavaUITooltipHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Selecting Install Garvevex Category Administrator also installs the Garvevex Category Editor((MCE)). Client workstations must meet the following minimum hardware requirements:
        ///
        ///- Operating System: Windows 7 Professional SP1, Windows 8 Professional, Windows 8.1 Professional U1 .
        ///- Processor: Quad Core or Better.
        ///- Disk Space Available: 10GB Minimum.
        ///
        ///For more information, refer to the JALBERIO Job Aid Garvevex Category Administrator Installation..
        /// </summary>
        public static string InstallJavaUITooltipInfo {
            get {
                return ResourceManager.GetString("InstallJavaUITooltipInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Set MARS (Multiple Active Record Sets)
        ///. When selected, you can have multiple batches of database statements executing, 
        ///while still maintaining default connection semantics in ADO.NET 2.0 ()
        ///windows-install-instructions-reference-guide.html#TOC_2155147286_1898238114MARS.
        /// </summary>
        public static string InstallMars {
            get {
                return ResourceManager.GetString("InstallMars", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Install Path.
        /// </summary>
        public static string InstallPath {
            get {
                return ResourceManager.GetString("InstallPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;B&gt;INSTALL PREREQUISITES:&lt;/B&gt;.
        /// </summary>
        public static string InstallPrerequisites {
            get {
                return ResourceManager.GetString("InstallPrerequisites", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Install will continue automatically after the restart..
        /// </summary>
        public static string InstallWillContinueAfterRestart {
            get {
                return ResourceManager.GetString("InstallWillContinueAfterRestart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Minimum {0}GB Disk Space Available on path {1}.
        /// </summary>
        public static string InsufficientDiskSpace {
            get {
                return ResourceManager.GetString("InsufficientDiskSpace", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Minimum {0}GB Installed RAM.
        /// </summary>
        public static string InsufficientRAM {
            get {
                return ResourceManager.GetString("InsufficientRAM", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SCT Archive name needs to have a file name of fewer than 80 characters in length, use only English language alpha characters and not include spaces in its name. Valid characters are: A-Z, a-z, 0-9, and ( - _ ).
        /// </summary>
        public static string InvalidArchiveNameFormat {
            get {
                return ResourceManager.GetString("InvalidArchiveNameFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Please enter a valid name for the Database.
        /// </summary>
        public static string InvalidDatabaseName {
            get {
                return ResourceManager.GetString("InvalidDatabaseName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Password should be greater than {0} and fewer than {1} characters in length and include at least three of the following: Uppercase Letter(A-Z), Lowercase Letter(a-z), Number(0-9), and special character(@ ! # $ % ^ + =); cannot contain user name + `{}[]()/\&apos;&quot;:;,?. For information about the password policy in the local environment, contact the administrator..
        /// </summary>
        public static string InvalidPasswordFormat {
            get {
                return ResourceManager.GetString("InvalidPasswordFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The name of a computer instance can have at most 16 characters. Please fix error and try again..
        /// </summary>
        public static string InvalidSqlInstanceName {
            get {
                return ResourceManager.GetString("InvalidSqlInstanceName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL username needs to start with a letter and contain only alphanumeric values and the followings: # _..
        /// </summary>
        public static string InvalidUsernameFormat {
            get {
                return ResourceManager.GetString("InvalidUsernameFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex ADF Auditing Database.
        /// </summary>
        public static string JALBERIOAuditTrails {
            get {
                return ResourceManager.GetString("JALBERIOAuditTrails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à JALBERIO Enterprise Event Database.
        /// </summary>
        public static string JALBERIOEvents {
            get {
                return ResourceManager.GetString("JALBERIOEvents", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex ADF Historian Database.
        /// </summary>
        public static string JALBERIOHistorianDB {
            get {
                return ResourceManager.GetString("JALBERIOHistorianDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex ADF Item Annotation Database.
        /// </summary>
        public static string JALBERIOItemAnnotation {
            get {
                return ResourceManager.GetString("JALBERIOItemAnnotation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex ADF Reporting Database.
        /// </summary>
        public static string JALBERIOReportingDB {
            get {
                return ResourceManager.GetString("JALBERIOReportingDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à If you wish to take advantage of Automatic File Transfer or Remote Major Operation Functionality, Garvevex DNS Name must be set to resolve to Garvevex Server&apos;s Machine DNS Name.
        /// </summary>
        public static string GarvevexDnsNameRequirement {
            get {
                return ResourceManager.GetString("GarvevexDnsNameRequirement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;GarvevexFaultTriage&gt;1&lt;/GarvevexFaultTriage&gt;&lt;FaultUser&gt;&lt;/FaultUser&gt;&lt;FaultPassword&gt;&lt;/FaultPassword&gt;.
        /// </summary>
        public static string GarvevexFault {
            get {
                return ResourceManager.GetString("GarvevexFault", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Fault Triage Database.
        /// </summary>
        public static string GarvevexFaultTriage {
            get {
                return ResourceManager.GetString("GarvevexFaultTriage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex III Database.
        /// </summary>
        public static string GarvevexIII {
            get {
                return ResourceManager.GetString("GarvevexIII", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex ADF Report Definition Database.
        /// </summary>
        public static string GarvevexReporting {
            get {
                return ResourceManager.GetString("GarvevexReporting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server Configuration Tool Database.
        /// </summary>
        public static string GarvevexSCT {
            get {
                return ResourceManager.GetString("GarvevexSCT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à If you have set a Garvevex Server Server DNS Name that is different from the actual DNS Name for the local machine, you must ensure that the DNS name you have set resolves correctly to the actual IP address for this machine. Ensure the Garvevex Server Server DNS Name is configured correctly on each of the Garvevex UI and Workstation client machines. Restart the machines to clear the host cache..
        /// </summary>
        public static string GarvevexServerDnsNameRequirement {
            get {
                return ResourceManager.GetString("GarvevexServerDnsNameRequirement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server General Configuration Database.
        /// </summary>
        public static string GarvevexTranslationDictionary {
            get {
                return ResourceManager.GetString("GarvevexTranslationDictionary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;GarvevexValue&gt;1&lt;/GarvevexValue&gt;.
        /// </summary>
        public static string GarvevexValue {
            get {
                return ResourceManager.GetString("GarvevexValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Microsoft SQL Server.
        /// </summary>
        public static string MicrosoftSqlInstance {
            get {
                return ResourceManager.GetString("MicrosoftSqlInstance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Right-Operand was required but not provided: {0}..
        /// </summary>
        public static string MissingRequiredParameter {
            get {
                return ResourceManager.GetString("MissingRequiredParameter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Modified successfully.
        /// </summary>
        public static string ModifiedSuccessfully {
            get {
                return ResourceManager.GetString("ModifiedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Network Adapter.
        /// </summary>
        public static string NetworkAdapter {
            get {
                return ResourceManager.GetString("NetworkAdapter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à JALBERIO supports Active Directory Only in a Server Install setup..
        /// </summary>
        public static string NoDomainControllerWindows {
            get {
                return ResourceManager.GetString("NoDomainControllerWindows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Installation is not supported on a personal Windows edition..
        /// </summary>
        public static string NoPersonalWindows {
            get {
                return ResourceManager.GetString("NoPersonalWindows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Not all installer files are found..
        /// </summary>
        public static string NotAllInstallerFilesAreFound {
            get {
                return ResourceManager.GetString("NotAllInstallerFilesAreFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Not all installer files are signed..
        /// </summary>
        public static string NotAllInstallerFilesAreSigned {
            get {
                return ResourceManager.GetString("NotAllInstallerFilesAreSigned", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Not all installer files have matching signatures..
        /// </summary>
        public static string NotAllInstallerFilesSignaturesMatch {
            get {
                return ResourceManager.GetString("NotAllInstallerFilesSignaturesMatch", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à OK.
        /// </summary>
        public static string OK {
            get {
                return ResourceManager.GetString("OK", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Enter Machine Name&gt; - Only letters and numbers are allowed..
        /// </summary>
        public static string OnlyLettersAndNumbersAreAllowed {
            get {
                return ResourceManager.GetString("OnlyLettersAndNumbersAreAllowed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Drive does not have sufficient space..
        /// </summary>
        public static string OutOfDiskSpaceException {
            get {
                return ResourceManager.GetString("OutOfDiskSpaceException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Parameter.
        /// </summary>
        public static string Parameter {
            get {
                return ResourceManager.GetString("Parameter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Password.
        /// </summary>
        public static string Password {
            get {
                return ResourceManager.GetString("Password", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à There is no sysadmin user for the SQL server instance selected. To continue, select another SQL server instance or setup Advanced Features manually after the install..
        /// </summary>
        public static string PasswordAdvancedFeaturesStandalone {
            get {
                return ResourceManager.GetString("PasswordAdvancedFeaturesStandalone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Password must be greater than 12 characters in length and include at least three of the following: Uppercase Letter(A-Z), Lowercase Letter(a-z), Number(0-9), and special character(@ ! # $ % ^ + =).
        /// </summary>
        public static string PasswordComplexity {
            get {
                return ResourceManager.GetString("PasswordComplexity", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Given password does not confirm with {0} Security Policy. Please try again..
        /// </summary>
        public static string PasswordIsNotValid {
            get {
                return ResourceManager.GetString("PasswordIsNotValid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Passwords do not match.
        /// </summary>
        public static string PasswordsDoNotMatch {
            get {
                return ResourceManager.GetString("PasswordsDoNotMatch", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Processing.
        /// </summary>
        public static string Processing {
            get {
                return ResourceManager.GetString("Processing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot proceed until the blocking processes are closed..
        /// </summary>
        public static string ProcessNeedsToBeClosed {
            get {
                return ResourceManager.GetString("ProcessNeedsToBeClosed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Currently installed version of product is not compatible with this version. It needs to be removed along with databases..
        /// </summary>
        public static string ProductNeedsToBeRemoved {
            get {
                return ResourceManager.GetString("ProductNeedsToBeRemoved", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à ?.
        /// </summary>
        public static string QuestionMark {
            get {
                return ResourceManager.GetString("QuestionMark", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Reboot Required.
        /// </summary>
        public static string RebootRequired {
            get {
                return ResourceManager.GetString("RebootRequired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à INSTALLED for upgrade..
        /// </summary>
        public static string RemoveAndRunSetupAgain {
            get {
                return ResourceManager.GetString("RemoveAndRunSetupAgain", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Remove Database(s).
        /// </summary>
        public static string RemoveDatabases {
            get {
                return ResourceManager.GetString("RemoveDatabases", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Removing.
        /// </summary>
        public static string Removing {
            get {
                return ResourceManager.GetString("Removing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Installer will attempt to remove and repair the installation..
        /// </summary>
        public static string RemovingIsRecommended {
            get {
                return ResourceManager.GetString("RemovingIsRecommended", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Repaired Successfully.
        /// </summary>
        public static string RepairedSuccessfully {
            get {
                return ResourceManager.GetString("RepairedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Repairing.
        /// </summary>
        public static string Repairing {
            get {
                return ResourceManager.GetString("Repairing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Disk volume with install path does not have at least {0}GB disk space available..
        /// </summary>
        public static string Require8GBOnDrive {
            get {
                return ResourceManager.GetString("Require8GBOnDrive", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Required: {0}, Installed: {1}.
        /// </summary>
        public static string RequiredVersusInstalled {
            get {
                return ResourceManager.GetString("RequiredVersusInstalled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Restart Now.
        /// </summary>
        public static string RestartNow {
            get {
                return ResourceManager.GetString("RestartNow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Resuming.
        /// </summary>
        public static string Resuming {
            get {
                return ResourceManager.GetString("Resuming", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Rolling Back.
        /// </summary>
        public static string RollingBack {
            get {
                return ResourceManager.GetString("RollingBack", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SCT Archive File.
        /// </summary>
        public static string SctArchive {
            get {
                return ResourceManager.GetString("SctArchive", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SCT archive was not found..
        /// </summary>
        public static string SctArchiveNotFound {
            get {
                return ResourceManager.GetString("SctArchiveNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server Foundation.
        /// </summary>
        public static string SCTPro {
            get {
                return ResourceManager.GetString("SCTPro", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server General Configuration Database.
        /// </summary>
        public static string SCTTranslationDictionary {
            get {
                return ResourceManager.GetString("SCTTranslationDictionary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à More than one active network adapter were found. Please select only one network adapter from the list..
        /// </summary>
        public static string SelectNetworkAdapter {
            get {
                return ResourceManager.GetString("SelectNetworkAdapter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt; Select web site to install Reporting web application &gt;.
        /// </summary>
        public static string SelectWebSite {
            get {
                return ResourceManager.GetString("SelectWebSite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service is in an inscrutable state. Please uninstall and run setup again to repair or uninstall..
        /// </summary>
        public static string ServiceInUnknownState {
            get {
                return ResourceManager.GetString("ServiceInUnknownState", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Setup files downloaded successfully.
        /// </summary>
        public static string SetupFilesDownloadedSuccessfully {
            get {
                return ResourceManager.GetString("SetupFilesDownloadedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Site Semantic Database.
        /// </summary>
        public static string Site_Semantic_Database {
            get {
                return ResourceManager.GetString("Site Semantic Database", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Something went wrong.
        /// </summary>
        public static string SomethingWentWrong {
            get {
                return ResourceManager.GetString("SomethingWentWrong", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à If you have multiple browser tabs displaying Spaces content, you must wait and then check the progress bar for the Spaces web application in the first open browser tab after clicking &quot;I Agree&quot; on this setup screen. Checking Spaces web application at any other time may cause Spaces failed authorization errors..
        /// </summary>
        public static string SpacesAuthorization {
            get {
                return ResourceManager.GetString("SpacesAuthorization", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sql Server 32-bit is not supported. Please install the 64-bit version of the Sql Server..
        /// </summary>
        public static string Sql32bitNotSupported {
            get {
                return ResourceManager.GetString("Sql32bitNotSupported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL authentication is disabled. To continue, please enable SQL authentication, then retry..
        /// </summary>
        public static string SqlAuthDisabled {
            get {
                return ResourceManager.GetString("SqlAuthDisabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot connect to the SQL Server. Please check the admin credentials and that Sql Server allows remote connections. Additionally for Garvevex Server Server split install, SQL server must be configured to support Mixed Mode Authentication..
        /// </summary>
        public static string SqlConnectionError {
            get {
                return ResourceManager.GetString("SqlConnectionError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sql Server Express is not supported..
        /// </summary>
        public static string SqlExpressIsNotSupported {
            get {
                return ResourceManager.GetString("SqlExpressIsNotSupported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL Express Edition is stand alone and is not supported by Garvevex Server. Proceed to continue with the install or cancel to load a supported SQL Server. Please ensure a compatible SQL Server is installed to proceed. This is not for Server Install or Complete installs..
        /// </summary>
        public static string SqlExpressToBeInstalled {
            get {
                return ResourceManager.GetString("SqlExpressToBeInstalled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL Instance.
        /// </summary>
        public static string SqlInstance {
            get {
                return ResourceManager.GetString("SqlInstance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Input SQL server is not found..
        /// </summary>
        public static string SqlInstanceNotFound {
            get {
                return ResourceManager.GetString("SqlInstanceNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à No SQL server selected!.
        /// </summary>
        public static string SqlInstanceNull {
            get {
                return ResourceManager.GetString("SqlInstanceNull", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à No Microsoft SQL instance is found on this server.
        ///1) Supported upgrade Microsoft SQL instances are detected.
        ///2) Garvevex Server Foundation Configuration Tool Platform Default
        ///3) SQL Server standard edition version 2012, 2014, 2016, and 2017.
        ///4) SQL Server enterprise edition version 2012, 2014, 2016, and 2017..
        /// </summary>
        public static string SqlNotFound {
            get {
                return ResourceManager.GetString("SqlNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Service did not start in the allotted time..
        /// </summary>
        public static string SqlServiceStartTimeout {
            get {
                return ResourceManager.GetString("SqlServiceStartTimeout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL TCP/IP is disabled. To continue, please enable SQL TCP/IP protocol via SQL Server Configuration Manager, then restart the SQL Server service..
        /// </summary>
        public static string SqlTcpIpDisabled {
            get {
                return ResourceManager.GetString("SqlTcpIpDisabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL user must be a member of the sysadmin role on the selected SQL instance..
        /// </summary>
        public static string SqlUserMustBeSysadmin {
            get {
                return ResourceManager.GetString("SqlUserMustBeSysadmin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error Getting Default SSRS service endpoint.
        /// </summary>
        public static string SsrsEndpointException {
            get {
                return ResourceManager.GetString("SsrsEndpointException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à SQL Server Reporting Services isn&apos;t configured yet. Use &apos;SQL Server Reporting Services Configuration Manager&apos; from Start Menu&gt;&gt;All Programs&gt;&gt;Microsoft SQL Server&gt;&lt;YourSqlInstance&gt;&gt;Configuration Tools to Configure Reporting Services. Specify the instance name below if different from default and try again.
        /// </summary>
        public static string SsrsNotConfigured {
            get {
                return ResourceManager.GetString("SsrsNotConfigured", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must start the service(s) manually and retry the installation..
        /// </summary>
        public static string StartServiceManually {
            get {
                return ResourceManager.GetString("StartServiceManually", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Step {0} of {1}.
        /// </summary>
        public static string StepXofY {
            get {
                return ResourceManager.GetString("StepXofY", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Test Login.
        /// </summary>
        public static string TestLogin {
            get {
                return ResourceManager.GetString("TestLogin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Third Party Support Path.
        /// </summary>
        public static string ThirdPartyPath {
            get {
                return ResourceManager.GetString("ThirdPartyPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Feature could not be installed..
        /// </summary>
        public static string UnableToDownloadDotNet35 {
            get {
                return ResourceManager.GetString("UnableToDownloadDotNet35", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Operator Parameter {0}, was not set..
        /// </summary>
        public static string UndefinedParameterException {
            get {
                return ResourceManager.GetString("UndefinedParameterException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Uninstall Advanced Features Locally.
        /// </summary>
        public static string UninstallAdvancedFeaturesLocally {
            get {
                return ResourceManager.GetString("UninstallAdvancedFeaturesLocally", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à My SQL server is standalone..
        /// </summary>
        public static string UninstallAdvancedFeaturesStandalone {
            get {
                return ResourceManager.GetString("UninstallAdvancedFeaturesStandalone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Uninstall Advanced Features on SQL Server.
        /// </summary>
        public static string UninstallAdvancedFeaturesWindows {
            get {
                return ResourceManager.GetString("UninstallAdvancedFeaturesWindows", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Uninstalled successfully.
        /// </summary>
        public static string UninstalledSuccessfully {
            get {
                return ResourceManager.GetString("UninstalledSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;B&gt;UNINSTALL PREREQUISITES:&lt;/B&gt;.
        /// </summary>
        public static string UninstallPrerequisites {
            get {
                return ResourceManager.GetString("UninstallPrerequisites", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An unknown exception occurred..
        /// </summary>
        public static string UnknownException {
            get {
                return ResourceManager.GetString("UnknownException", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Unknown SQL Browser Status.
        /// </summary>
        public static string UnknownSqlBrowserStatus {
            get {
                return ResourceManager.GetString("UnknownSqlBrowserStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Operating system is not supported..
        /// </summary>
        public static string UnsupportedOS {
            get {
                return ResourceManager.GetString("UnsupportedOS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Unsupported SQL Instance.
        /// </summary>
        public static string UnsupportedSql {
            get {
                return ResourceManager.GetString("UnsupportedSql", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Upgraded Successfully.
        /// </summary>
        public static string UpgradedSuccessfully {
            get {
                return ResourceManager.GetString("UpgradedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Upgrade from Windows Server to Windows Workstation is not supported..
        /// </summary>
        public static string UpgradedWindowsNotSupported {
            get {
                return ResourceManager.GetString("UpgradedWindowsNotSupported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Upgrading between major releases is not supported..
        /// </summary>
        public static string UpgradeNotSupportedPatchOrBuild {
            get {
                return ResourceManager.GetString("UpgradeNotSupportedPatchOrBuild", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &lt;B&gt;UPGRADE PREREQUISITES:&lt;/B&gt;.
        /// </summary>
        public static string UpgradePrerequisites {
            get {
                return ResourceManager.GetString("UpgradePrerequisites", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à User cancelled the elevation process..
        /// </summary>
        public static string UserCancelledElevation {
            get {
                return ResourceManager.GetString("UserCancelledElevation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à User Cancelled Execution..
        /// </summary>
        public static string UserCancelledExecution {
            get {
                return ResourceManager.GetString("UserCancelledExecution", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Username.
        /// </summary>
        public static string Username {
            get {
                return ResourceManager.GetString("Username", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à I did not change the state of any service..
        /// </summary>
        public static string UserNoticeStoppingServices {
            get {
                return ResourceManager.GetString("UserNoticeStoppingServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à I did not change the state of any service so I will retry the operation..
        /// </summary>
        public static string UserNoticeStopRetry {
            get {
                return ResourceManager.GetString("UserNoticeStopRetry", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Garvevex Server services may stop. This will stop all Garvevex Server communication..
        /// </summary>
        public static string UserNoticeStopServices {
            get {
                return ResourceManager.GetString("UserNoticeStopServices", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à View Install Log.
        /// </summary>
        public static string ViewInstallLog {
            get {
                return ResourceManager.GetString("ViewInstallLog", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Check the Install Instructions for details..
        /// </summary>
        public static string ViewLogForDetails {
            get {
                return ResourceManager.GetString("ViewLogForDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Windows does not have support for virtualization thus installation cannot continue. Virtualization needs to be enabled in BIOS..
        /// </summary>
        public static string VirtualizationIsDisabled {
            get {
                return ResourceManager.GetString("VirtualizationIsDisabled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Waiting.
        /// </summary>
        public static string WaitingForService {
            get {
                return ResourceManager.GetString("WaitingForService", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Web Site.
        /// </summary>
        public static string WebSite {
            get {
                return ResourceManager.GetString("WebSite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Must install SP1 for Windows 7 64-bit..
        /// </summary>
        public static string Win7SP1Required {
            get {
                return ResourceManager.GetString("Win7SP1Required", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Must install update KB2919442 for Windows 8.1 64-bit..
        /// </summary>
        public static string Win81U1Required {
            get {
                return ResourceManager.GetString("Win81U1Required", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Window Authentication.
        /// </summary>
        public static string WindowsAuth {
            get {
                return ResourceManager.GetString("WindowsAuth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Windows is updating and cannot proceed..
        /// </summary>
        public static string WindowsIsUpdating {
            get {
                return ResourceManager.GetString("WindowsIsUpdating", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Must install SP1 for Windows Server 2008 R2 64-bit..
        /// </summary>
        public static string WinServer2008R2SP1Required {
            get {
                return ResourceManager.GetString("WinServer2008R2SP1Required", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Must install later than update KB2919355 for Windows Server 2012 R2 64-bit..
        /// </summary>
        public static string WinServer2012R2U1Required {
            get {
                return ResourceManager.GetString("WinServer2012R2U1Required", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Extended Metadata Database.
        /// </summary>
        public static string XMS {
            get {
                return ResourceManager.GetString("XMS", resourceCulture);
            }
        }
    }
}
