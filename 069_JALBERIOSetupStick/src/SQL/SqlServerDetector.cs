/*
 * Finds SQL Server database engine instances on this machine and models an instance for later
 * checks. Detection lists Windows services whose display name starts with "SQL Server (" and takes
 * the instance name from the parentheses. It then looks up the version in the registry: first in
 * the 32-bit view, then, on a 64-bit OS, in the 64-bit view. SqlServerInstance carries the name,
 * version and bitness, and answers whether the name points at this machine and whether it is a
 * named instance. FindByInstanceName matches instances despite different spellings of the local
 * host.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.ServiceProcess;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlServerDetector
    {
        #region Fields
        private ILog log;
        #endregion

        public SqlServerDetector(ILog log) { this.log = log; }

        #region Public Methods
        /// <summary>
        /// The query is lazy. Services, registry reads and the log message run only when the result
        /// is enumerated, and again on every enumeration.
        /// </summary>
        public IEnumerable<SqlServerInstance> DetermineLocalSqlServerInstances()
        {
            return ServiceController.GetServices()
                                    .Where(x => x.DisplayName.StartsWith("SQL Server ("))
                                    .Select(x => x.DisplayName.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[2].Trim(new char[] { '(', ')' }))
                                    .Select(x =>
                                    {
                                        // Stays 0.0 when neither registry view knows the instance.
                                        Version VersionNumber = new Version();
                                        // Instance Names\SQL maps the instance name to a value
                                        // that names the subkey holding
                                        // MSSQLServer\CurrentVersion. Null means this view has no
                                        // such entry.
                                        object InstanceNameInRegistry32 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\Instance Names\\SQL", x, RegistryView.Registry32);

                                        if (InstanceNameInRegistry32 != null)
                                        {
                                            VersionNumber = new Version(LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry32 + "\\MSSQLServer\\CurrentVersion", "CurrentVersion", RegistryView.Registry32).ToString());
                                        }

                                        object InstanceNameInRegistry64 = null;

                                        // The 64-bit view is only consulted when the 32-bit lookup
                                        // found nothing, so an instance listed in both views is
                                        // reported as 32-bit.
                                        if (Environment.Is64BitOperatingSystem && InstanceNameInRegistry32 == null)
                                        {
                                            InstanceNameInRegistry64 = LookupKey("Software\\Microsoft\\Microsoft SQL Server\\Instance Names\\SQL", x, RegistryView.Registry64);
                                            if (InstanceNameInRegistry64 != null)
                                            {
                                                VersionNumber = new Version(LookupKey("Software\\Microsoft\\Microsoft SQL Server\\" + InstanceNameInRegistry64 + "\\MSSQLServer\\CurrentVersion", "CurrentVersion", RegistryView.Registry64).ToString());
                                            }
                                        }

                                        // Turns the service's instance name into a connectable
                                        // server name. The default instance MSSQLSERVER becomes
                                        // "localhost", and SQLEXPRESS becomes
                                        // "localhost\SQLEXPRESS".
                                        if (x == "MSSQLSERVER") { x = "localhost"; }
                                        else{ x = "localhost\\" + x; }

                                        // Is64Bit is true only when the instance was found through
                                        // the 64-bit registry view.
                                        var instance = new SqlServerInstance(x,
                                                                            VersionNumber,
                                                                            (InstanceNameInRegistry64 != null),
                                                                            Environment.Is64BitOperatingSystem);

                                        log.LogMessage("Found SQL instance. " + instance.ToString());

                                        return instance;
                                    });
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Opens HKLM in the requested view read-only and returns the named value, or null when the
        /// key or value is missing. Both keys are disposed before returning.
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

    /// <summary>
    /// Describes one instance by server name, version and bitness. IsSsrsConfigured is set only by
    /// callers that know it, and stays null otherwise.
    /// </summary>
    public class SqlServerInstance
    {
        public string InstanceName { get; private set; }
        public Version VersionNumber { get; private set; }
        public bool Is64Bit { get; private set; }

        /// <summary>
        /// Compares the host part before any backslash with local aliases and with every unicast
        /// address of every interface, re-enumerating interfaces on each read. For example, on
        /// machine MYPC both ".\SQLEXPRESS" and "mypc\X" are local, but "LOCALHOST" is not, because
        /// only the machine name is compared case-insensitively.
        /// </summary>
        public bool IsLocalInstance
        {
            get
            {
                List<string> allIPAddresses = new List<string>();

                foreach (var nic in System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces())
                {
                    foreach (var ip in nic.GetIPProperties().UnicastAddresses.Select(x => x.Address))
                    {
                        allIPAddresses.Add(ip.ToString());
                    }
                }

                string InstanceName = this.InstanceName.Split(new char[] { '\\' })[0];

                if (InstanceName == "(local)" ||
                    InstanceName == "localhost" ||
                    InstanceName.ToLower() == Environment.MachineName.ToLower() ||
                    InstanceName == "." ||
                    allIPAddresses.Contains(InstanceName))
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// True only when text follows the first backslash. For example, "localhost\SQLEXPRESS" is
        /// named, while "localhost" and "localhost\" are not.
        /// </summary>
        public bool IsNamedInstance
        {
            get
            {
                var splitInstance = this.InstanceName.Split(new char[] { '\\' });

                if (splitInstance.Length > 1 && splitInstance[1] != String.Empty)
                {
                    return true;
                }

                return false;
            }
        }

        public SqlServerInstance(string InstanceName, Version VersionNumber, bool Is64Bit, bool IsOs64Bit)
        {
            this.InstanceName = InstanceName;
            this.VersionNumber = VersionNumber;
            this.Is64Bit = Is64Bit;
        }

        public bool? IsSsrsConfigured { get; set; }

        public override string ToString()
        {
            // Produces text such as "Name: 'localhost'  Version: '13.0.4001.0'  64-bit", which the
            // detector writes to the log.
            string instanceToString = "Name: '" + InstanceName + "'  Version: '" + VersionNumber.ToString() + "'  ";
            if (Is64Bit)
            {
                instanceToString += "64-bit";
            }
            else
            {
                instanceToString += "32-bit";
            }
            return instanceToString;
        }
    }

    public static class SqlServerInstanceExtensions
    {
        public static SqlServerInstance FindByInstanceName(this IEnumerable<SqlServerInstance> sqlServerInstances, string instanceName, string[] ipAddresses = null)
        {
            return sqlServerInstances.FirstOrDefault(x => 
            {
                var leftInstanceName = x.InstanceName.Split(',')[0]
                                                .ToLower()
                                                .Replace("(local)", ".")
                                                .Replace(Environment.MachineName.ToLower(), ".")
                                                .Replace("localhost", ".")
                                                .Replace("127.0.0.1", ".");

                var rightInstanceName = instanceName.Split(',')[0]
                                                .ToLower()
                                                .Replace("(local)", ".")
                                                .Replace(Environment.MachineName.ToLower(), ".")
                                                .Replace("localhost", ".")
                                                .Replace("127.0.0.1", ".");

                // When no addresses are passed, GetIpAddresses is called again for every instance
                // compared.
                foreach (var ipAddress in (ipAddresses ?? GetIpAddresses()))
	            {
                    leftInstanceName = leftInstanceName.Replace(ipAddress, ".");
                    rightInstanceName = rightInstanceName.Replace(ipAddress, ".");
	            }
                
                return leftInstanceName == rightInstanceName;
            });
        }

        /// <summary>
        /// Returns the IPv4 addresses of only the first up, non-loopback interface. With no such
        /// interface, an empty array is returned.
        /// </summary>
        public static string[] GetIpAddresses()
        {
            return System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                                    .Where(x=>x.OperationalStatus == System.Net.NetworkInformation.OperationalStatus.Up)
                                    .Where(x=>x.NetworkInterfaceType != System.Net.NetworkInformation.NetworkInterfaceType.Loopback)
                                    .Take(1)
                                    .SelectMany(x=>x.GetIPProperties().UnicastAddresses)
                                    .Where(x=>x.Address.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                                    .Select(x=>x.Address.ToString())
                                    .ToArray();
        }
    }
}
