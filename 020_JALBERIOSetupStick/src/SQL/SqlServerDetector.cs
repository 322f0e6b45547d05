/*
 * Finds SQL Server instances on this machine and describes instances by name, version and bitness.
 * DetermineLocalSqlServerInstances lists Windows services named "SQL Server (...)", looks each
 * instance up first in the 32-bit and then in the 64-bit registry view to read its version, and
 * turns the instance name into a "localhost" server name. SqlServerInstance is the record that
 * SqlServerConnector and SsrsDetector also fill. The extension methods match a name against a list
 * of instances after reducing each spelling of this machine to ".".
 */
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;
using Microsoft.Win32;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlServerDetector
    {
        private ILog log;
        public SqlServerDetector(ILog log)
        {
            this.log = log;
        }

        /// <summary>
        /// The query is lazy, so services and registry are read again on each enumeration. The
        /// display name "SQL Server (SQLEXPRESS)" splits on spaces into three parts, and the third,
        /// with its parentheses trimmed, becomes "localhost\SQLEXPRESS". The default instance
        /// "MSSQLSERVER" becomes plain "localhost".
        /// </summary>
        public IEnumerable<SqlServerInstance> DetermineLocalSqlServerInstances()
        {
            return ServiceController.GetServices()
                   .Where(x => x.DisplayName.StartsWith("SQL Server ("))
                   .Select(x => x.DisplayName.Split(new char[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries)[2].Trim(new char[] { '(', ')' }))
                   .Select(x =>
                   {
                       System.Version currentVersion = new System.Version();
                       // The Instance Names value gives the instance's registry folder, under
                       // which CurrentVersion holds the version string.
                       object w32Value = LookupKey(@"Software\Microsoft\Microsoft SQL Server\Instance Names\SQL", x, RegistryView.Registry32);
                       if (w32Value != null)
                       {
                           currentVersion = new System.Version(LookupKey(@"Software\Microsoft\Microsoft SQL Server\" + w32Value + @"\MSSQLServer\CurrentVersion", "CurrentVersion", RegistryView.Registry32).ToString());
                       }

                       object w64Value = null;
                       // The 64-bit view is searched only on a 64-bit OS when the 32-bit view had
                       // no entry. So an instance found in the 32-bit view is reported with
                       // Is64Bit false.
                       if (System.Environment.Is64BitOperatingSystem && w32Value == null)
                       {
                           w64Value = LookupKey(@"Software\Microsoft\Microsoft SQL Server\Instance Names\SQL", x, RegistryView.Registry64);
                           // If the instance is missing from both views, the default version is kept.
                           if (w64Value != null)
                           {
                               currentVersion = new System.Version(LookupKey(@"Software\Microsoft\Microsoft SQL Server\" + w64Value + @"\MSSQLServer\CurrentVersion", "CurrentVersion", RegistryView.Registry64).ToString());
                           }
                       }

                       if (x == "MSSQLSERVER")
                       {
                           x = "localhost";
                       }
                       else
                       {
                           x = @"localhost\" + x;
                       }

                       // The last argument is false, so instances found here are never marked
                       // Express.
                       return new SqlServerInstance(
                            x,
                            currentVersion,
                            w64Value != null,
                            System.Environment.Is64BitOperatingSystem,
                            false);
                   }
                   );
        }

        /// <summary>
        /// Opens HKEY_LOCAL_MACHINE in the given view and returns the named value, or null when the
        /// key or value is missing.
        /// </summary>
        private static object LookupKey(string path, string name, RegistryView registryView)
        {
            using (RegistryKey commonKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, registryView))
            {
                using (RegistryKey subKey = commonKey.OpenSubKey(path, false))
                {
                    if (subKey != null)
                    {
                        return subKey.GetValue(name, null);
                    }
                }
            }

            return null;
        }
    }

    public class SqlServerInstance
    {
        public string InstanceName { get; private set; }
        public System.Version VersionNumber { get; private set; }
        public bool Is64Bit { get; private set; }
        public bool IsExpress { get; private set; }
        /// <summary>
        /// Compares the server part before any backslash with "(local)", "localhost", ".", this
        /// machine's name ignoring case, or any unicast address of any interface. Addresses are
        /// gathered again on every read.
        /// </summary>
        public bool IsLocalInstance
        {
            get
            {
                var LocalIpAddresses = new List<string>();
                foreach(System.Net.NetworkInformation.NetworkInterface NetworkInterface in System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces())
                {
                    foreach(System.Net.IPAddress IpAddress in NetworkInterface.GetIPProperties().UnicastAddresses.Select(x => x.Address))
                    {
                        LocalIpAddresses.Add(IpAddress.ToString());
                    }
                }

                var ServerName = InstanceName.Split('\\')[0];
                if(ServerName == "(local)" || ServerName == "localhost" || ServerName.ToLower() == System.Environment.MachineName.ToLower() || ServerName == "." || LocalIpAddresses.Contains(ServerName))
                {
                    return true;
                }

                return false;
            }
        }
        /// <summary>
        /// True only when a non-empty part follows the first backslash, so "localhost\" and
        /// "localhost" both give false.
        /// </summary>
        public bool IsNamedInstance
        {
            get
            {
                var parts = InstanceName.Split('\\');
                if (parts.Length > 1 && parts[1] != string.Empty)
                {
                    return true;
                }

                return false;
            }
        }

        public SqlServerInstance(
            string InstanceName,
            System.Version VersionNumber,
            bool Is64Bit,
            bool IsOs64Bit,
            bool IsExpress
        )
        {
            this.InstanceName = InstanceName;
            this.VersionNumber = VersionNumber;
            this.Is64Bit = Is64Bit;
            this.IsExpress = IsExpress;
        }

        public bool? IsSsrsConfigured { get; set; }

        public override string ToString()
        {
            var description = "Name: '" + InstanceName + "'  Version: '" + VersionNumber.ToString()
                + "'  ";
            if (Is64Bit)
            {
                description += "64-bit";
            }
            else
            {
                description += "32-bit";
            }

            return description;
        }
    }

    public static class SqlServerInstanceExtensions
    {
        public static SqlServerInstance FindByInstanceName(this IEnumerable<SqlServerInstance> sqlServerInstances, string instanceName, string[] ipAddresses = null)
        {
            return sqlServerInstances.FirstOrDefault(x =>
            {
                var leftInstanceName = x.InstanceName.Split(',')[0].ToLower().Replace("(local)", ".").Replace(System.Environment.MachineName.ToLower(), ".").Replace("localhost", ".").Replace("127.0.0.1", ".");
                var rightInstanceName = instanceName.Split(',')[0].ToLower().Replace("(local)", ".").Replace(System.Environment.MachineName.ToLower(), ".").Replace("localhost", ".").Replace("127.0.0.1", ".");
                foreach (var ipAddress in (ipAddresses ?? GetIpAddresses()))
                {
                    leftInstanceName = leftInstanceName.Replace(ipAddress, ".");
                    rightInstanceName = rightInstanceName.Replace(ipAddress, ".");
                }
                return leftInstanceName == rightInstanceName;
            });
        }

        /// <summary>
        /// Uses only the first interface that is up and not loopback and returns its IPv4 addresses
        /// as text, or an empty array when no such interface exists.
        /// </summary>
        public static string[] GetIpAddresses()
        {
            return System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                .Where(x =>
                    x.OperationalStatus == System.Net.NetworkInformation.OperationalStatus.Up &&
                    x.NetworkInterfaceType != System.Net.NetworkInformation.NetworkInterfaceType.Loopback)
                .FirstOrDefault()?.GetIPProperties().UnicastAddresses
                .Where(x => x.Address.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork)
                .Select(x => x.Address.ToString())
                .ToArray() ?? new string[0];
        }
    }
}
