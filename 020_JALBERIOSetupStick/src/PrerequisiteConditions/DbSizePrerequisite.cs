/*
 * Prerequisite check that compares, for each server volume, the space used by the listed
 * databases, scaled by a growth percentage, with that volume's free space. RunCheck must run
 * first. It reads SQL credentials from engine variables, queries master, fills diskSizes, and sets
 * isApplicable when any volume falls short. IsApplicable and GetMessageBlocks only read that
 * stored state. Missing credentials or a failed query leave the check not applicable.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Windows;
using System.Windows.Documents;
using JALBERIO.Setup.Stick.SQL;
using SqlCredential = JALBERIO.Setup.Stick.SQL.SqlCredential;

namespace JALBERIO.Setup.Stick.PrerequisiteConditions
{
    public class DbSizePrerequisite : IPrerequisite
    {
        private readonly IList<DbSizeRequirement> sizeRequirements;
        private readonly IEngine engine;
        private readonly ISqlServerConnector sqlServerConnector;
        private readonly ILog log;

        /// <summary>
        /// Keyed by volume mount point; each entry accumulates the used MB of matching databases on
        /// that volume. Only RunCheck fills it.
        /// </summary>
        private readonly IDictionary<string, DiskSizeResult> diskSizes = new Dictionary<string, DiskSizeResult>();
        private bool isApplicable;

        public DbSizePrerequisite(IEngine engine, IEnumerable<DbSizeRequirement> sizeRequirements, ISqlServerConnector sqlServerConnector, ILog log)
        {
            this.sizeRequirements = sizeRequirements.ToList();
            this.engine = engine;
            this.sqlServerConnector = sqlServerConnector;
            this.log = log;
        }

        public void RunCheck()
        {
            var sqlCredential = SqlCredential.FromEngineVariables(engine);
            // Without credentials nothing is queried and IsApplicable stays false.
            if (sqlCredential == null)
            {
                return;
            }

            // Returns one row per database and volume. File size counts 8 KB pages, so size / 128
            // gives MB (12800 pages is 100 MB), and available bytes / 1048576 gives MB.
            using (var sqlServerConnection = sqlServerConnector.GetConnection(sqlCredential, "master"))
            using (var cmd = new SqlCommand(@"
                SELECT
	                DB_NAME(f.database_id) AS DatabaseName,
	                volume_mount_point AS Drive,
	                SUM(CONVERT(INT, f.size / 128.0)) as SpaceUsedInMB,
	                CONVERT(INT, available_bytes / 1048576.0) AS FreeSpaceInMB
                FROM sys.master_files as f
                CROSS APPLY sys.dm_os_volume_stats(f.database_id, f.FILE_ID)
                GROUP BY DB_NAME(f.database_id), volume_mount_point, available_bytes
            ", sqlServerConnection))
            {
                try
                {
                    sqlServerConnection.Open();
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var dbName = reader["DatabaseName"].ToString();
                            // Rows for databases not named in sizeRequirements are ignored.
                            if (sizeRequirements.Any(x => x.DbName == dbName))
                            {
                                var drive = reader["Drive"].ToString();
                                var usedInMb = Convert.ToDouble(reader["SpaceUsedInMB"]);
                                var freeSpaceInMb = Convert.ToDouble(reader["FreeSpaceInMB"]);
                                // Databases on the same volume add their used space together,
                                // while free space is simply overwritten with the latest row's
                                // value.
                                if (diskSizes.ContainsKey(drive))
                                {
                                    diskSizes[drive].SpaceUsedMb += usedInMb;
                                    diskSizes[drive].FreeDriveSpaceMb = freeSpaceInMb;
                                }
                                else
                                {
                                    diskSizes[drive] = new DiskSizeResult { SpaceUsedMb = usedInMb, FreeDriveSpaceMb = freeSpaceInMb };
                                }
                            }
                        }

                        // Only support a single growth percentage right now
                        var growthPercentage = sizeRequirements.First().GrowthPercentage / 100d;

                        foreach (var result in diskSizes)
                        {
                            // The percentage is a multiplier on used space, not an increment. For
                            // example, 40960 MB used at 150% needs 61440 MB free, so a volume with
                            // 51200 MB free fails.
                            var requiredSpace = result.Value.SpaceUsedMb * growthPercentage;
                            if (requiredSpace > result.Value.FreeDriveSpaceMb)
                            {
                                log.LogMessage($"DB server drive '{result.Key}' does not meet the available space requirements. Requesting {requiredSpace / 1024:#.#} GB free with only {result.Value.FreeDriveSpaceMb / 1024:#.#} GB available.");
                                // One short volume is enough to make the prerequisite applicable.
                                isApplicable = true;
                            }
                            else
                            {
                                log.LogMessage($"DB server drive '{result.Key}' meets the available space requirements. Requesting {requiredSpace / 1024:#.#} GB free of the {result.Value.FreeDriveSpaceMb / 1024:#.#} GB available.");
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    // Failures are only logged; isApplicable keeps whatever was set before the
                    // exception, and an empty sizeRequirements also lands here via First().
                    log.LogMessage("Failed to determine disk usage because:");
                    log.LogException(e);
                }
                finally
                {
                    sqlServerConnection.Close();
                }
            }
        }

        public bool IsApplicable()
        {
            return isApplicable;
        }

        public bool ContainsHtml()
        {
            return false;
        }

        /// <summary>
        /// Requires a prior RunCheck and a non-empty sizeRequirements, since First() throws
        /// otherwise. Used and free space are summed across all volumes, so the message shows one
        /// total rather than per-volume figures.
        /// </summary>
        public Block[] GetMessageBlocks()
        {
            // Only support a single growth percentage right now
            var growthPercentage = sizeRequirements.First().GrowthPercentage / 100d;
            var usedInMb = diskSizes.Sum(x => x.Value.SpaceUsedMb);
            var freeSpace = diskSizes.Sum(x => x.Value.FreeDriveSpaceMb);

            // Rounded up to whole GB, e.g. 61440 MB at 100% gives 60 and 10.2 gives 11. gbFree is
            // only logged; the user message shows the needed figure alone.
            var gbNeeded = Math.Ceiling(usedInMb * growthPercentage / 1024);
            var gbFree = freeSpace / 1024;

            log.LogMessage($"Requesting the DB server have {gbNeeded:#.#} GB of free space. Current free space: {gbFree:#.#} GB.");

            return new Block[]
            {
                PrerequisiteConstants.BulletLine(string.Format(Properties.Resources.DbSizePrerequisite, gbNeeded.ToString("n0"))),
            };
        }

        public BlockCollection GetHtmlToXamlMessageBlocks()
        {
            return null;
        }

        /// <summary>
        /// Per-volume accumulator used only inside this class.
        /// </summary>
        private class DiskSizeResult
        {
            public double SpaceUsedMb { get; set; }
            public double FreeDriveSpaceMb { get; set; }
        }
    }

    /// <summary>
    /// A database to measure and its growth percentage; only the first entry's percentage is ever
    /// applied.
    /// </summary>
    public class DbSizeRequirement
    {
        public string DbName { get; set; }
        public int GrowthPercentage { get; set; }
    }
}
