using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;

namespace Evvedor.Common.Configuration
{
    /// <summary>
    /// Reads typed settings from the appSettings section, falling back to the GlobalSettings
    /// section when a key is absent there. Every getter returns the caller's default rather than
    /// throwing when a value is missing or cannot be parsed.
    /// </summary>
    public static class AppSettings
    {
        /// <summary>
        /// This field must stay above Settings, because static fields are initialised in text order
        /// and GetSettings reads this path.
        /// </summary>
        private static readonly string ConfigFilename =
            AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;

        /// <summary>
        /// Reading once here means that edits to the file after the class is first touched are not
        /// seen until the process restarts.
        /// </summary>
        private static readonly KeyValueConfigurationCollection Settings = GetSettings();
        /// <summary>
        /// This has no initialiser on purpose, since GetSettings assigns it while Settings is being
        /// initialised. An initialiser here would run afterwards and overwrite that value.
        /// </summary>
        private static NameValueCollection logSettings;

        /// <summary>
        ///     Encrypts the settings section in the application configuration file.
        ///     This function should be used in the installation program after the application is installed.
        ///     It will encrypt the app settings once for all applications that share the same configuration file.
        ///     The application should never decrypt the appsettings section.  It can read the section with out problems.
        /// </summary>
        public static void EncryptConfig()
        {
            // Errors are written to the event log and not rethrown, so a failed encryption does
            // not stop the installer.
            try
            {
                var configFileMap = new ExeConfigurationFileMap {ExeConfigFilename = ConfigFilename};

                // open the configuration file
                var config = ConfigurationManager.OpenMappedExeConfiguration(configFileMap, ConfigurationUserLevel.None);

                // The section is protected with the DPAPI provider, so only the machine that
                // encrypted it can read it back. Reading through the configuration API decrypts it
                // transparently.
                var section = config.GetSection("appSettings");

                // if the section is not protected 
                if (!section.SectionInformation.IsProtected)
                {
                    // protect the section
                    section.SectionInformation.ProtectSection("DataProtectionConfigurationProvider");

                    // save the change to the configuration file
                    config.Save(ConfigurationSaveMode.Full);
                }
            }
            catch (Exception ex)
            {
                // log the error
                var source = EventLog.SourceExists("LicensingService") ? @"LicensingService" : @"Application";
                // The code falls back to the Application source when the service's own event
                // source is not registered.
                EventLog.WriteEntry(source, ex.Message, EventLogEntryType.Error);
            }
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static bool GetBoolValue(string appSettingKey, bool defaultValue)
        {
            // appSettings is consulted first, and a key present there hides the same key in
            // GlobalSettings.
            var setting = Settings[appSettingKey];
            string value;
            if (setting == null)
            {
                // A key found in neither section returns the default without parsing anything.
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                value = logSettings[appSettingKey];

            }
            else
            {
                value = setting.Value;
            }
            bool returnValue;
            // Parsing uses the current culture. Text such as "yes" or "1" does not parse, so the
            // default is returned.
            if (!bool.TryParse(value, out returnValue)) returnValue = defaultValue;
            return returnValue;
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static DateTime GetDateValue(string appSettingKey, DateTime defaultValue)
        {
            var setting = Settings[appSettingKey];
            string value;
            if (setting == null)
            {
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                value = logSettings[appSettingKey];

            }
            else
            {
                value = setting.Value;
            }
            DateTime returnValue;
            if (!DateTime.TryParse(value, out returnValue)) returnValue = defaultValue;
            // The time part is discarded, even for the default. For example, "2020-05-01 14:30"
            // comes back as midnight on 1 May 2020.
            return returnValue.Date;
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static double GetDoubleValue(string appSettingKey, double defaultValue)
        {
            var setting = Settings[appSettingKey];
            string value;
            if (setting == null)
            {
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                value = logSettings[appSettingKey];

            }
            else
            {
                value = setting.Value;
            }
            double returnValue;
            // Parsing uses the current culture, so "1,5" reads as 1.5 only where the comma is the
            // decimal separator.
            if (!double.TryParse(value, out returnValue)) returnValue = defaultValue;
            return returnValue;
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static int GetIntValue(string appSettingKey, int defaultValue)
        {
            var setting = Settings[appSettingKey];
            string value;
            if (setting == null)
            {
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                value = logSettings[appSettingKey];

            }
            else
            {
                value = setting.Value;
            }
            int returnValue;
            // Values outside the Int32 range, or values with a decimal point, fail to parse and
            // return the default.
            if (!int.TryParse(value, out returnValue)) returnValue = defaultValue;
            return returnValue;
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static string GetStringValue(string appSettingKey, string defaultValue)
        {
            var setting = Settings[appSettingKey];
            string returnValue;
            if (setting == null)
            {
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                returnValue = logSettings[appSettingKey];

            }
            else
            {
                returnValue = setting.Value;
            }
            // An empty value counts as missing, so a key written as value="" still yields the
            // default.
            if (string.IsNullOrEmpty(returnValue)) returnValue = defaultValue;
            return returnValue;
        }

        /// <summary>
        ///     Returns the specfic value from the configuration 
        /// </summary>
        /// <param name="appSettingKey">Settings to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns></returns>
        public static TimeSpan GetTimeSpanValue(string appSettingKey, TimeSpan defaultValue)
        {
            var setting = Settings[appSettingKey];
            string value;
            if (setting == null)
            {
                if (logSettings[appSettingKey] == null)
                    return defaultValue;
                value = logSettings[appSettingKey];

            }
            else
            {
                value = setting.Value;
            }

            TimeSpan returnValue;
            // The format is [d.]hh:mm[:ss]. For example, "00:30:00" is 30 minutes and "1.02:00:00"
            // is 26 hours.
            if (!TimeSpan.TryParse(value, out returnValue)) returnValue = defaultValue;
            return returnValue;
        }

        /// <summary>
        ///     Returns the specified value from the configuration.
        /// </summary>
        /// <typeparam name="T">The type of the setting to return</typeparam>
        /// <param name="appSettingKey">Setting to look for</param>
        /// <param name="defaultValue">Default value to return</param>
        /// <returns>
        ///     An instance of T containing the setting if found or a default value instance if not.
        /// </returns>
        public static T GetValue<T>(string appSettingKey, T defaultValue)
        {
            // Get the type converter for the target type
            TypeConverter converter = TypeDescriptor.GetConverter(typeof(T));

            // Get the setting from config
            KeyValueConfigurationElement setting = Settings[appSettingKey];

            // If the setting doesn't exist, return the default value
            if (setting == null)
            {
                // Only appSettings is consulted by this method, not GlobalSettings.
                return defaultValue;
            }

            try
            {
                // Convert the string in config to the target type and return the value
                object ret = converter.ConvertFromString(setting.Value);
                // Any conversion failure, including an invalid cast, is caught below and turns
                // into the default.
                return (T)ret;
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        ///     Opens the configuration and retrieves the appsettings section.  This only opens the section the first time
        ///     this function is called.
        /// </summary>
        /// <returns></returns>
        private static KeyValueConfigurationCollection GetSettings()
        {
            // This opens the file the domain was started with, not a per-user configuration.
            var configFileMap = new ExeConfigurationFileMap { ExeConfigFilename = ConfigFilename };
            var config = ConfigurationManager.OpenMappedExeConfiguration(configFileMap, ConfigurationUserLevel.None);
            // This yields an empty collection when the section is not declared, so the getters can
            // index it without a null check.
            logSettings = config.GetSection("GlobalSettings") != null ? ConfigurationManager.GetSection("GlobalSettings") as NameValueCollection : new NameValueCollection();
            return config.AppSettings.Settings;
        }
    }
}
