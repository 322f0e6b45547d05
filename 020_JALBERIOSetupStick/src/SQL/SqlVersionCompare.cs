/*
 * Decides whether a SQL Server instance meets the configured requirements and returns a message
 * with a flag as a key/value pair. Checks run in a fixed order and the first failure wins: minimum
 * major version, then 32-bit SQL on a 64-bit environment, then minimum build for a given major,
 * then Express.
 */
using System.Collections.Generic;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlVersionCompare
    {
        private bool allow32BitSqlOn64BitOs;
        private IEnvironment environment;
        private int minimumMajorVersion;
        private Dictionary<int, int> minimumBuildForMajorCollection;
        private bool blockSqlExpress;

        public SqlVersionCompare(bool allow32BitSqlOn64BitOs, IEnvironment environment, int minimumMajorVersion, Dictionary<int, int> minimumBuildForMajorCollection, bool blockSqlExpress = false)
        {
            this.allow32BitSqlOn64BitOs = allow32BitSqlOn64BitOs;
            this.environment = environment;
            this.minimumMajorVersion = minimumMajorVersion;
            this.minimumBuildForMajorCollection = minimumBuildForMajorCollection;
            this.blockSqlExpress = blockSqlExpress;
        }

        /// <summary>
        /// Success returns an empty message with true. For the build check, a map entry 13 → 4001
        /// rejects version 13.0.1601.5 because its Build 1601 is below 4001. Majors with no entry
        /// pass, and a null map skips the check entirely.
        /// </summary>
        public KeyValuePair<string, bool> IsVersionSupported(SqlServerInstance instance)
        {
            if (instance.VersionNumber.Major < minimumMajorVersion)
            {
                return new KeyValuePair<string, bool>(string.Format(Properties.Resources.UnsupportedSql, instance.VersionNumber.ToString()), false);
            }
            if (!allow32BitSqlOn64BitOs && !instance.Is64Bit && environment.Is64Bit)
            {
                return new KeyValuePair<string, bool>(Properties.Resources.Sql32bitNotSupported, false);
            }
            if (minimumBuildForMajorCollection != null)
            {
                foreach (var item in minimumBuildForMajorCollection)
                {
                    if (instance.VersionNumber.Major == item.Key
                        && instance.VersionNumber.Build < item.Value
                        )
                    {
                        return new KeyValuePair<string, bool>(string.Format(Properties.Resources.UnsupportedSql, instance.VersionNumber.ToString()), false);
                    }
                }
            }
            if (blockSqlExpress && instance.IsExpress)
            {
                return new KeyValuePair<string, bool>(string.Format(Properties.Resources.SqlExpressIsNotSupported), false);
            }
            return new KeyValuePair<string, bool>(string.Empty, true);
        }
    }
}
