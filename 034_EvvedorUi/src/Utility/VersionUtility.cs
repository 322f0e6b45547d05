/*
 * Reports two versions: the running assembly's own version, and the version stored in the
 * local-machine registry for an installed component. The registry version falls back to the fixed
 * InvalidSMVersion value whenever it cannot be read.
 */
namespace Evvedor.Ui.Utility
{
    using System;
    using System.Reflection;
    using Microsoft.Win32;

    internal sealed class VersionUtility
    {
        private const string KeyRegistrySM = @"SOFTWARE\Dranotra Controls\SAM";
        /// <summary>
        /// Returned when the key or its Version value is missing or empty, or when registry access
        /// or parsing throws.
        /// </summary>
        private const string InvalidSMVersion = "9999.9999.9999.9999";

        public Version ProductVersion
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().Version;
            }
        }

        public Version InstalledSMVersion
        {
            get
            {
                System.Version installedSMVer = new System.Version(InvalidSMVersion);
                try
                {
                    using (RegistryKey key = Registry.LocalMachine.OpenSubKey(KeyRegistrySM))
                    {
                        if (key == null)
                        {
                            return installedSMVer;
                        }

                        object valueVer = key.GetValue("Version");
                        if (valueVer == null)
                        {
                            return installedSMVer;
                        }

                        string smVersion = valueVer.ToString();
                        if (string.IsNullOrEmpty(smVersion))
                        {
                            return installedSMVer;
                        }

                        // System.Version throws on text it cannot parse, such as a single number
                        // with no dot; the catch below turns that into the fallback value.
                        installedSMVer = new System.Version(smVersion);
                    }
                }
                catch (Exception)
                {
                    installedSMVer = new System.Version(InvalidSMVersion);
                }

                return installedSMVer;
            }
        }
    }
}
