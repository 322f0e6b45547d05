/*
 * Reads and writes typed values held in a client settings section of the running application's
 * configuration file. On first use, the static initializer opens that file once, keeps the
 * Configuration object for saving, and selects one ClientSettingsSection. Each getter looks up a
 * key, parses the element's XML text, and returns the caller's default when the key is missing or
 * the text does not parse. Setters turn values into strings and all go through SetStringValue,
 * which only changes keys that already exist and then saves the file.
 */
using System;
using System.Configuration;
using System.Globalization;

namespace Evvedor.Common.Configuration
{
    public static class SettingsHelpers
    {
        private static readonly string ConfigFileName =
            AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;

        /// <summary>
        /// GetSettings assigns this during static initialization, before Setting is set;
        /// SetStringValue saves through it, so changes made to Setting elements are written to the
        /// same file.
        /// </summary>
        private static System.Configuration.Configuration settingsConfig;

        /// <summary>
        /// If no client settings section exists, this is an empty collection.
        /// </summary>
        private static readonly SettingElementCollection Setting = GetSettings();

        public static bool GetBoolValue(string appSettingKey, bool defaultValue)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting == null)
                return defaultValue;
            bool value;
            // bool.TryParse ignores case, so "TRUE" parses, but "1" or "yes" fall back to
            // defaultValue.
            if (!bool.TryParse(setting.Value.ValueXml.InnerText, out value)) value = defaultValue;
            return value;
        }

        public static DateTime GetDateValue(string appSettingKey, DateTime defaultValue)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting == null)
                return defaultValue;
            DateTime value;
            // The invariant culture matches the text SetDateValue writes; .Date then drops any
            // time part, so a stored date and time comes back as midnight of that day.
            if (!DateTime.TryParse(setting.Value.ValueXml.InnerText, CultureInfo.InvariantCulture, DateTimeStyles.None, out value)) value = defaultValue;
            return value.Date;
        }

        public static double GetDoubleValue(string appSettingKey, double defaultValue)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting == null)
                return defaultValue;
            double value;
            // Thousands separators are allowed and the invariant culture is used, so "1,234.5"
            // reads as 1234.5 whatever the machine's locale.
            if (!double.TryParse(setting.Value.ValueXml.InnerText, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out value)) value = defaultValue;
            return value;
        }

        public static int GetIntValue(string appSettingKey, int defaultValue)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting == null)
                return defaultValue;
            int value;
            // Text outside the int range, such as "3000000000", fails to parse and returns
            // defaultValue.
            if (!int.TryParse(setting.Value.ValueXml.InnerText, out value)) value = defaultValue;
            return value;
        }

        public static string GetStringValue(string appSettingKey, string defaultValue)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting == null)
                return defaultValue;
            // Empty element text counts as unset and yields defaultValue; whitespace-only text is
            // returned as it is.
            return string.IsNullOrEmpty(setting.Value.ValueXml.InnerText)
                ? defaultValue
                : setting.Value.ValueXml.InnerText;
        }

        public static bool SetBooleanValue(string appSettingKey, bool value)
        {
            // Convert.ToString on a bool gives "True" or "False", which GetBoolValue parses back.
            return SetStringValue(appSettingKey, Convert.ToString(value));
        }

        public static bool SetDateValue(string appSettingKey, DateTime value)
        {
            return SetStringValue(appSettingKey, Convert.ToString(value, CultureInfo.InvariantCulture));
        }

        public static bool SetDoubleValue(string appSettingKey, double value)
        {
            return SetStringValue(appSettingKey, Convert.ToString(value, CultureInfo.InvariantCulture));
        }

        public static bool SetIntValue(string appSettingKey, int value)
        {
            return SetStringValue(appSettingKey, Convert.ToString(value));
        }

        /// <summary>
        /// Unknown keys are never added: the method returns false and nothing is saved. A match
        /// updates the in-memory element and saves the whole configuration in Minimal mode.
        /// </summary>
        public static bool SetStringValue(string appSettingKey, string value)
        {
            var setting = Setting.Get(appSettingKey);
            if (setting != null)
            {
                setting.Value.ValueXml.InnerText = value;
                settingsConfig.Save(ConfigurationSaveMode.Minimal, false);
                return true;
            }
            return false;
        }

        private static SettingElementCollection GetSettings()
        {
            var configFileMap = new ExeConfigurationFileMap {ExeConfigFilename = ConfigFileName};
            var config =
                ConfigurationManager.OpenMappedExeConfiguration(configFileMap, ConfigurationUserLevel.None);
            settingsConfig = config;
            ClientSettingsSection settings = null;
            // Every declared section group is scanned, and the last ClientSettingsSection found
            // replaces any earlier one, so with several such sections only the final one in
            // enumeration order is used.
            foreach (ConfigurationSectionGroup sectionGroup in config.SectionGroups)
            {
                if (sectionGroup.IsDeclared)
                {
                    foreach (var section in sectionGroup.Sections)
                        settings = section as ClientSettingsSection ?? settings;
                }
            }
            // With no client settings section, getters return their defaults and setters return
            // false instead of failing.
            if (settings == null) return new SettingElementCollection();
            return settings.Settings;
        }
    }
}
