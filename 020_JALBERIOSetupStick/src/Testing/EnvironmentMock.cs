/*
 * Environment description built from constructor arguments, except for two fixed OS strings and a
 * runtime directory taken from the process's current directory when the object is created. Tests
 * choose the Windows and .NET 4 versions, the server, 64-bit, domain-controller and
 * personal-edition flags, the host name, the SQL and SSRS instance lists and the update level.
 * These values steer code that inspects the machine.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.Stick.Testing
{
    public class EnvironmentMock : IEnvironment
    {
        public Version WindowsVersion { get; private set; }
        public string OsProductName { get; }
        public string OsReleaseId { get; }
        public Version Net4Version { get; private set; }
        public Boolean IsServerOs { get; private set; }
        public Boolean Is64Bit { get; private set; }
        public String HostName { get; private set; }
        public IEnumerable<SqlServerInstance> LocalSqlInstances { get; private set; }
        public IEnumerable<SqlServerInstance> LocalSsrsInstances { get; private set; }
        public Int32 WindowsUpdateLevel { get; private set; }
        public Boolean IsDomainController { get; private set; }
        public Boolean IsPersonalWindows { get; private set; }
        public String RuntimeDirectory { get; private set; }
        /// <summary>
        /// Each argument is stored as passed, including null; the instance lists are kept as the
        /// same references, not copied.
        /// </summary>
        public EnvironmentMock(Version WindowsVersion, Boolean IsServerOs, Boolean Is64Bit, String HostName, IEnumerable<SqlServerInstance> LocalSqlInstances, IEnumerable<SqlServerInstance> LocalSsrsInstances, Int32 WindowsUpdateLevel, Boolean IsDomainController, Boolean IsPersonalWindows, Version Net4Version)
        {
            this.WindowsVersion = WindowsVersion;
            // Product name and release id are always these two values, whatever Windows version is
            // passed in.
            this.OsProductName = "Windows 10";
            this.OsReleaseId = "1603";
            this.IsServerOs = IsServerOs;
            this.Is64Bit = Is64Bit;
            this.HostName = HostName;
            this.LocalSqlInstances = LocalSqlInstances;
            this.LocalSsrsInstances = LocalSsrsInstances;
            this.WindowsUpdateLevel = WindowsUpdateLevel;
            this.IsDomainController = IsDomainController;
            this.IsPersonalWindows = IsPersonalWindows;
            // The runtime directory below is captured once, so a later change of the current
            // directory is not reflected here.
            this.Net4Version = Net4Version;
            // code under test may expect directory to exist
            this.RuntimeDirectory = Directory.GetCurrentDirectory(); 
        }
    }
}
