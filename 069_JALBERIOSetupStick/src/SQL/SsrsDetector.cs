/*
 * Finds running Reporting Services instances on this machine and reports each one's version and
 * whether it has been configured. Services are selected by display name, and the instance name is
 * cut out of the parentheses. The registry entries under Instance Names\RS then lead to the
 * instance's Setup key. The 32-bit view is checked first, and the 64-bit view only when that fails
 * on a 64-bit OS. Results come back as SqlServerInstance objects with IsSsrsConfigured set.
 */
using JALBERIO.Setup.Stick.Properties;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SsrsDetector
    {
        public IEnumerable<SqlServerInstance> DetermineLocalSsrsInstances()
        {
            // Lazy, so services and registry are read again on each enumeration. Stopped services
            // are left out.
            return ServiceController.GetServices()
                                    .Where(x => x.DisplayName.StartsWith("SQL Server Reporting Services (") && x.Status == ServiceControllerStatus.Running)
                                    .Select(x => x.DisplayName.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[4].Trim(new char[] { '(', ')' }))
                                    .Select(x =>
                                    {
                                        // The version stays 0.0, and isConfigured stays false,
                                        // when no registry view knows the instance or its Setup
                                        // key lacks the values.
                                        Version VersionNumber = new Version();
                                        bool isConfigured = false;
                                        object InstanceNameInRegistry32 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\Instance Names\\RS", x, RegistryView.Registry32);

                                        if (InstanceNameInRegistry32 != null)
                                        {
                                            object Version32 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry32 + "\\Setup", "Version", RegistryView.Registry32);
                                            if (Version32 != null)
                                                VersionNumber = new Version(Version32.ToString());
                                            // Configured only when RSConfiguration reads exactly
                                            // "Configured". A missing value converts to an empty
                                            // string and counts as not configured.
                                            isConfigured = (Convert.ToString(LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry32 + "\\Setup", "RSConfiguration", RegistryView.Registry32)) == "Configured");
                                        }

                                        object InstanceNameInRegistry64 = null;

                                        // As with engine instances, an entry found in the 32-bit
                                        // view wins, and the result is then reported as 32-bit.
                                        if (Environment.Is64BitOperatingSystem && InstanceNameInRegistry32 == null)
                                        {
                                            InstanceNameInRegistry64 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\Instance Names\\RS", x, RegistryView.Registry64);
                                            if (InstanceNameInRegistry64 != null)
                                            {
                                                object Version64 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry64 + "\\Setup", "Version", RegistryView.Registry64);
                                                if (Version64 != null)
                                                    VersionNumber = new Version(Version64.ToString());
                                                isConfigured = (Convert.ToString(LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry64 + "\\Setup", "RSConfiguration", RegistryView.Registry64)) == "Configured");
                                            }
                                        }

                                        return new SqlServerInstance(x,
                                                                    VersionNumber,
                                                                    (InstanceNameInRegistry64 != null),
                                                                    Environment.Is64BitOperatingSystem)
                                                                    {
                                                                        IsSsrsConfigured = isConfigured
                                                                    };
                                    });
        }
        #region Private Methods
        /// <summary>
        /// Same read-only lookup as the engine detector uses: returns null when the key or value is
        /// missing.
        /// </summary>
        private static object LookupKey(string path, string name, RegistryView registryView)
        {
            using (RegistryKey hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView))
            {
                using (RegistryKey key = hklm.OpenSubKey(path, false))
                {
                    if (key != null)
                        return key.GetValue(name, null);
                }
            }

            return null;
        }
        #endregion
    }
}
