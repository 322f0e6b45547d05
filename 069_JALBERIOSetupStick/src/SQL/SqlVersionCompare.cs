/*
 * Decides whether a SQL Server instance meets configured minimums, and returns a user-facing
 * message with the verdict as a key/value pair. IsVersionSupported applies three checks in order
 * and returns at the first failure: major version, then 32-bit SQL on a 64-bit OS, then a minimum
 * build per major version. Only certain thresholds get specific messages; any other threshold
 * falls back to the generic unsupported text.
 */
using JALBERIO.Setup.Stick.Properties;
using System.Collections.Generic;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlVersionCompare
    {
        #region fields
        /// <summary>
        /// When false, a 32-bit instance on a 64-bit OS is rejected.
        /// </summary>
        private bool allow32BitSqlOn64BitOs;
        private IEnvironment environment;
        private int minimumMajorVersion;
        /// <summary>
        /// Maps a major version to the lowest accepted build for it. May be null, which skips the
        /// build check.
        /// </summary>
        private Dictionary<int, int> minimumBuildForMajorCollection;
        #endregion

        #region ctor
        public SqlVersionCompare(bool allow32BitSqlOn64BitOs, IEnvironment environment, int minimumMajorVersion, Dictionary<int, int> minimumBuildForMajorCollection)
        {
            this.allow32BitSqlOn64BitOs = allow32BitSqlOn64BitOs;
            this.environment = environment;
            this.minimumMajorVersion = minimumMajorVersion;
            this.minimumBuildForMajorCollection = minimumBuildForMajorCollection;
        }
        #endregion

        #region public methods
        /// <summary>
        /// Checks various validation conditions against a given <see cref="SqlServerInstance"/>
        /// </summary>
        /// <param name="instance">The <see cref="SqlServerInstance"/> to validate</param>
        /// <returns>A message with the supported / unsupported reason and whether the instance is supported</returns>
        public KeyValuePair<string, bool> IsVersionSupported(SqlServerInstance instance)
        {
            // For example, with minimumMajorVersion 12, an instance at 11.0.x fails with the
            // MinSql2014 message. A minimum that has no specific message uses UnsupportedSql.
            if (instance.VersionNumber.Major < minimumMajorVersion)
            {
                string minumumVersionMessage = Resources.UnsupportedSql;
                if (minimumMajorVersion == 13) { minumumVersionMessage = Resources.MinSql2016; }
                else if (minimumMajorVersion == 12) { minumumVersionMessage = Resources.MinSql2014; }
                else if (minimumMajorVersion == 11) { minumumVersionMessage = Resources.MinSql2012; }

                return new KeyValuePair<string, bool>(minumumVersionMessage, false);
            }

            // The OS bitness comes from the injected environment, not from the instance.
            if (allow32BitSqlOn64BitOs == false && !instance.Is64Bit && environment.Is64Bit)
            {
                return new KeyValuePair<string, bool>(Resources.Sql32bitNotSupported, false);
            }

            if (minimumBuildForMajorCollection != null)
            { 
                foreach (var minBuildForMajor in minimumBuildForMajorCollection)
                {
                    // For example, with {13: 4001}, version 13.0.1601 fails because 1601 < 4001,
                    // while 13.0.4001 and any 14.x pass. Only the build field is compared, not
                    // minor or revision, and the first failing entry decides the message.
                    if (instance.VersionNumber.Major == minBuildForMajor.Key && instance.VersionNumber.Build < minBuildForMajor.Value)
                    {
                        string versionMessage = Resources.UnsupportedSql;
                        if (minBuildForMajor.Key == 13 && minBuildForMajor.Value == 4001) { versionMessage = Resources.Sql2016Sp1Required; }
                        else if (minBuildForMajor.Key == 12 && minBuildForMajor.Value == 5000) { versionMessage = Resources.Sql2014Sp2Required; }
                        else if (minBuildForMajor.Key == 12 && minBuildForMajor.Value == 4100) { versionMessage = Resources.Sql2014Sp1Required; }
                        else if (minBuildForMajor.Key == 11 && minBuildForMajor.Value == 6020) { versionMessage = Resources.Sql2012Sp3Required; }
                        else if (minBuildForMajor.Key == 11 && minBuildForMajor.Value == 5058) { versionMessage = Resources.Sql2012Sp2Required; }
                        else if (minBuildForMajor.Key == 11 && minBuildForMajor.Value == 3000) { versionMessage = Resources.Sql2012Sp1Required; }

                        return new KeyValuePair<string, bool>(versionMessage, false);
                    }
                }
            }
            return new KeyValuePair<string, bool>(Resources.SupportedSql, true);
        }
        #endregion
    }
}
