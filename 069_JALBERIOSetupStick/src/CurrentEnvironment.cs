/*
 * Answers questions about the machine the setup runs on, for code that works through IEnvironment.
 * Four flags (server, domain controller, 64-bit and personal edition) come from engine condition
 * checks made once in the constructor, so they stay fixed for the object's life. The other
 * properties are worked out again on every access. These are the Windows version and update level,
 * the installed .NET 4 version read from the registry, the host name, the local SQL Server and
 * SSRS instances found by new detector objects, and the directory the bundle was started from.
 */
using JALBERIO.Setup.Stick.SQL;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Microsoft.Win32;

namespace JALBERIO.Setup.Stick
{
    public class CurrentEnvironment : IEnvironment
    {
        private ILog log;
        private IEngine engine;
        public CurrentEnvironment(ILog log, IEngine engine)
        {
            this.log = log;
            this.engine = engine;



            // The engine evaluates these conditions here, once, and the results are kept in the
            // private-set properties below.
            this.IsServerOs = engine.EvaluateCondition("NTProductType = 3");
            this.IsDomainController = engine.EvaluateCondition("NTProductType = 2");
            this.Is64Bit = engine.EvaluateCondition("VersionNT64");
            this.IsPersonalWindows = engine.EvaluateCondition("NTSuitePersonal = 1");
        }

        public Version WindowsVersion
        {
            get
            {
                return Environment.OSVersion.Version;
            }
        }

        /// <summary>
        /// Maps the running Windows build to a small number that GetWindowsUpdateName turns into
        /// text. On Windows 10, build thresholds give 0 to 5; for example, build 15063 or 16000
        /// gives 3. Windows 6.3 reads the registry instead. Every other version, and 6.3 when the
        /// key is absent, falls back to the engine's ServicePackLevel variable, or to 0 when that
        /// variable is missing.
        /// </summary>
        public int WindowsUpdateLevel
        {
            get
            {
                if (WindowsVersion.Major == 10)
                {
                    if (WindowsVersion.Build >= 17074)
                        return 5;
                    if (WindowsVersion.Build >= 16299)
                        return 4;
                    if (WindowsVersion.Build >= 15063)
                        return 3;
                    if (WindowsVersion.Build >= 14393)
                        return 2;
                    if (WindowsVersion.Build >= 10586)
                        return 1;
                    return 0;
                }
                else if (WindowsVersion.Major == 6 && WindowsVersion.Minor == 3)
                {
                    //there is no resolution to detecting the difference between RTM, Microsoft KB2919355, and Microsoft KB2919442 without parsing the registry
                    using (RegistryKey ntVersionKey = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows NT\\CurrentVersion"))
                    {
                        if (ntVersionKey != null)
                        {
                            // Takes the second dot-separated field of BuildLabEx as a number;
                            // 17031 or higher counts as update level 1, anything lower as 0.
                            var ntBuildVersion = int.Parse(((string)ntVersionKey.GetValue("BuildLabEx")).Split('.')[1]);
                            return ntBuildVersion >= 17031 ? 1 : 0;
                        }
                    }
                }
                return engine.BootstrapperApplication.Engine.NumericVariables.Contains("ServicePackLevel") ?
                        (int)engine.BootstrapperApplication.Engine.NumericVariables["ServicePackLevel"] : 0;
            }
        }

        /// <summary>
        /// Reads the .NET 4 Release value from the 32-bit registry view and returns the highest
        /// version whose threshold it reaches, logging the raw value and the match. For example,
        /// Release 394802 or 394900 gives 4.6.2. Each access reads the registry and logs again.
        /// </summary>
        public Version Net4Version
        {
            get
            {
                using (RegistryKey net4VersionKey =
                    RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"))
                {
                    if (net4VersionKey != null)
                    {
                        if (net4VersionKey.GetValue("Release") != null)
                        {
                            int keyValue = (int)net4VersionKey.GetValue("Release");
                            log.LogMessage(".NET Framework Release Key found: " + keyValue);


                            if (keyValue >= 461308)
                            {
                                log.LogMessage(".NET 4.7.1 or later detected");
                                return new Version(4, 7, 1, 0);
                            }

                            if (keyValue >= 460798)
                            {
                                log.LogMessage(".NET 4.7 or later detected");
                                return new Version(4, 7, 0, 0);
                            }

                            if (keyValue >= 394802)
                            {
                                log.LogMessage(".NET 4.6.2 or later detected");
                                return new Version(4, 6, 2, 0);
                            }

                            if (keyValue >= 394254)
                            {
                                log.LogMessage(".NET 4.6.1 or later detected");
                                return new Version(4, 6, 1, 0);
                            }

                            if (keyValue >= 393295)
                            {
                                log.LogMessage(".NET 4.6 or later detected");
                                return new Version(4, 6, 0, 0);
                            }

                            if (keyValue >= 379893)
                            {
                                log.LogMessage(".NET 4.5.2 or later detected");
                                return new Version(4, 5, 2, 0);
                            }

                            if (keyValue >= 378675)
                            {
                                log.LogMessage(".NET 4.5.1 or later detected");
                                return new Version(4, 5, 1, 0);
                            }

                            if (keyValue >= 378389)
                            {
                                log.LogMessage(".NET 4.5 or later detected");
                                return new Version(4, 5, 0, 0);
                            }
                        }
                        else if (net4VersionKey.GetValue("Install") != null)
                        {
                            // With no Release value, an Install value alone means the base 4.0
                            // version.
                            return new Version(4, 0, 0, 0);
                        }
                    }
                }

                // Reached when the key is missing, when neither value exists, or when Release is
                // below every threshold; a Major of 0 means no .NET 4 was found.
                return new Version(0, 0, 0, 0);
            }
        }

        public bool IsServerOs
        {
            get;
            private set;
        }

        public bool Is64Bit
        {
            get;
            private set;
        }

        public bool IsDomainController
        {
            get;
            private set;
        }

        public bool IsPersonalWindows
        {
            get;
            private set;
        }

        public string HostName
        {
            get
            {
                return Dns.GetHostName();
            }
        }

        /// <summary>
        /// Each access builds a new detector, so every read scans for instances again rather than
        /// reusing an earlier result.
        /// </summary>
        public IEnumerable<SqlServerInstance> LocalSqlInstances => new SqlServerDetector(log).DetermineLocalSqlServerInstances();
        public IEnumerable<SqlServerInstance> LocalSsrsInstances => new SsrsDetector().DetermineLocalSsrsInstances();

        /// <summary>
        /// Burn's WixBundleOriginalSource is the path of the bundle as it was started.
        /// </summary>
        public string RuntimeDirectory => System.IO.Path.GetDirectoryName(engine.StringVariables["WixBundleOriginalSource"]);
    }
}
