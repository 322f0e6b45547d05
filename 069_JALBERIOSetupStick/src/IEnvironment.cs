using System;
using System.Collections.Generic;
using JALBERIO.Setup.Stick.SQL;

namespace JALBERIO.Setup.Stick
{
    public interface IEnvironment
    {
        // Environment information
        Version WindowsVersion { get; }
        int WindowsUpdateLevel { get; }
        Version Net4Version { get; }
        bool IsServerOs { get; }
        bool Is64Bit { get; }
        bool IsDomainController { get; }
        bool IsPersonalWindows { get; }
        string HostName { get; }
        /// <summary>
        /// The folder the setup runs from, where its installer files are.
        /// </summary>
        string RuntimeDirectory { get; }

        /// <summary>
        /// Database engine instances of SQL Server found on this machine.
        /// </summary>
        IEnumerable<SqlServerInstance> LocalSqlInstances { get; }
        /// <summary>
        /// SQL Server Reporting Services instances found on this machine.
        /// </summary>
        IEnumerable<SqlServerInstance> LocalSsrsInstances { get; }
    }
}
