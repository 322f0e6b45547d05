namespace JALBERIO.Setup.DynamiteBA.Properties
{
    /// <summary>
    /// The strings of Properties/Resources.resx.
    /// </summary>
    public class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("JALBERIO.Setup.DynamiteBA.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        public static global::System.Globalization.CultureInfo Culture { get; set; }

        public static string AllowRebootParameterDescription => ResourceManager.GetString("AllowRebootParameterDescription", Culture);
        public static string AlreadyInstalled => ResourceManager.GetString("AlreadyInstalled", Culture);
        public static string AlreadyUninstalled => ResourceManager.GetString("AlreadyUninstalled", Culture);
        public static string CustomInstallToolTip => ResourceManager.GetString("CustomInstallToolTip", Culture);
        public static string DefaultInstallToolTip => ResourceManager.GetString("DefaultInstallToolTip", Culture);
        public static string HelpHeader => ResourceManager.GetString("HelpHeader", Culture);
        public static string HelpParameterDescription => ResourceManager.GetString("HelpParameterDescription", Culture);
        public static string InvalidParameters => ResourceManager.GetString("InvalidParameters", Culture);
        public static string IpAddressParameterDescription => ResourceManager.GetString("IpAddressParameterDescription", Culture);
        public static string MacAddressParameterDescription => ResourceManager.GetString("MacAddressParameterDescription", Culture);
        public static string NetworkAdapterNameParameterDescription => ResourceManager.GetString("NetworkAdapterNameParameterDescription", Culture);
        public static string PassiveParameterDescription => ResourceManager.GetString("PassiveParameterDescription", Culture);
        public static string PdirParameterDescription => ResourceManager.GetString("PdirParameterDescription", Culture);
        public static string RemoveDbParameterDescription => ResourceManager.GetString("RemoveDbParameterDescription", Culture);
        public static string SilentParameterDescription => ResourceManager.GetString("SilentParameterDescription", Culture);
        public static string SitenameParameterDescription => ResourceManager.GetString("SitenameParameterDescription", Culture);
        public static string SqlPasswordParameterDescription => ResourceManager.GetString("SqlPasswordParameterDescription", Culture);
        public static string SqlServerParameterDescription => ResourceManager.GetString("SqlServerParameterDescription", Culture);
        public static string SqlTimeoutParameterDescription => ResourceManager.GetString("SqlTimeoutParameterDescription", Culture);
        public static string SqlUserParameterDescription => ResourceManager.GetString("SqlUserParameterDescription", Culture);
        public static string SqlVersionWarning => ResourceManager.GetString("SqlVersionWarning", Culture);
        public static string TPdirParameterDescription => ResourceManager.GetString("TPdirParameterDescription", Culture);
        public static string ThisParameterDoesNotExpectAValue => ResourceManager.GetString("ThisParameterDoesNotExpectAValue", Culture);
        public static string UninstallParameterDescription => ResourceManager.GetString("UninstallParameterDescription", Culture);
    }
}
