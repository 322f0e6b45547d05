using System;
using System.Collections.Generic;
using System.IO.Compression;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;
using SolreTra.Garvevex.DataAccess.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Caches update manifest packages found in the CCT release_mode_packages directory
    /// </summary>
    public class ReleaseModeCache
    {
        /// <summary>
        /// Singleton ReleaseModeCache instance
        /// </summary>
        private static readonly ReleaseModeCache INSTANCE = new ReleaseModeCache();

        /// <summary>
        /// Package finder to retrieve update manifest packages
        /// </summary>
        private PackageFinder packageFinder;

        /// <summary>
        /// Package parser used to parse update manifest info from packages
        /// </summary>
        private ReleaseModePackageParser packageParser;

        /// <summary>
        /// ICollection of ReleaseModePackageInfo objects
        /// </summary>
        private ICollection<ReleaseModePackageInfo> releaseModes = new List<ReleaseModePackageInfo>();

        /// <summary>
        /// Singleton instance has already been initialized
        /// </summary>
        private bool initialized;

        /// <summary>
        /// The ACS version used in DMCS 10.1. (the version could not be calculated due to service pack inconsistencies)
        /// </summary>
        private const int AcsVersionFor10_1 = 62;
        /// <summary>
        /// The DMCS version used in DMCS 10.1. (the version could not be calculated due to service pack inconsistencies)
        /// </summary>
        private const int DmcsVersionFor10_1 = 62;

        /// <summary>
        /// Private default contructor to ensure singleton
        /// </summary>
        private ReleaseModeCache()
        {

        }

        /// <summary>
        /// Retrieves the ReleaseModeCache singleton
        /// </summary>
        public static ReleaseModeCache Instance
        {
            // Shared by all callers; the fields below are not locked, so Refresh racing against
            // readers can see partial state.
            get { return INSTANCE;  }
        }

        /// <summary>
        /// Defaults the package finder instance
        /// </summary>
        private void InitializePackageFinder()
        {
            packageFinder = new PackageFinder();
        }

        /// <summary>
        /// Sets the package finder
        /// </summary>
        public PackageFinder PackageFinder
        {
            set
            {
                packageFinder = value;
            }
        }

        /// <summary>
        /// Defaults the package parser instance
        /// </summary>
        private void InitializePackageParser()
        {
            packageParser = new ReleaseModePackageParser();
        }

        /// <summary>
        /// Sets the package parser
        /// </summary>
        public ReleaseModePackageParser PackageParser
        {
            set
            {
                packageParser = value;
            }
        }

        /// <summary>
        /// Updates the ReleaseModeCache with any new packages in release_mode_packages folder
        /// </summary>
        public void Refresh()
        {
            if (packageFinder == null)
            {
                InitializePackageFinder();
            }
            if (packageParser == null)
            {
                InitializePackageParser();
            }

            // The whole collection is replaced, so packages removed from the folder are dropped
            // from the cache.
            ICollection<string> packageFiles = GetPackageFiles(packageFinder);
            releaseModes = GetReleaseModes(packageFiles, packageParser);
            initialized = true;
        }

        /// <summary>
        /// Retrieves update manifest package file paths
        /// </summary>
        /// <param name="finder">package finder</param>
        /// <returns>ICollection of update manifest paths</returns>
        private ICollection<string> GetPackageFiles(PackageFinder finder)
        {
            string path = CCTConfiguration.GetProperty("da.releaseModePackagesPath");
            return finder.FindPackages(path);
        }

        /// <summary>
        /// Retrieves update manifest info from update manifest package paths
        /// </summary>
        /// <param name="packageFiles">update manifest package paths</param>
        /// <param name="parser">Release mode package parser</param>
        /// <returns>ICollection of ReleaseModePackageInfos</returns>
        private ICollection<ReleaseModePackageInfo> GetReleaseModes(ICollection<string> packageFiles, ReleaseModePackageParser parser)
        {
            ICollection<ReleaseModePackageInfo> retVal = new List<ReleaseModePackageInfo>(packageFiles.Count);
            // Starts empty, so no package is matched as already known and each one goes through
            // the validator.
            Dictionary<string, IList<PackageInfo>> currentPackages = new Dictionary<string, IList<PackageInfo>>();

            foreach (string packageFile in packageFiles)
            {
                PackageInfo pi = parser.GetPackageInfo(currentPackages, packageFile);
                // Packages that failed to read still come back as ReleaseModePackageInfo, so
                // invalid ones are cached too; check Valid where that matters.
                if (pi is ReleaseModePackageInfo)
                {
                    retVal.Add((ReleaseModePackageInfo)pi);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Retrieves a list of all release modes that can be switched to from the current database
        /// </summary>
        public ICollection<ReleaseModePackageInfo> ReleaseModes
        {
            get
            {
                // Built lazily on first use. Later changes on disk are picked up only by an
                // explicit Refresh.
                if (!initialized)
                {
                    Refresh();
                }
                return releaseModes;
            }
        }

        /// <summary>
        /// Returns the release mode that is supported by the currently installed device controller version, acs version, and database version.
        /// </summary>
        public ReleaseModePackageInfo CurrentReleaseMode
        {
            get
            {
                Version databaseVersion = FdcStaticData.DatabaseVersion;
                int acsVersion = FdcStaticData.ACSVersion;
                int dmcsVersion = FdcStaticData.DMCSVersion;

                return GetSupportedReleaseMode(dmcsVersion, acsVersion, databaseVersion);
            }
        }

        /// <summary>
        /// Returns the database version for the currently installed release mode package or, if not found, the local base database version.
        /// </summary>
        public Version CurrentReleaseModeDatabaseVersion
        {
            get
            {
                ReleaseModePackageInfo releaseModePackageInfo = CurrentReleaseMode;

                if (releaseModePackageInfo != null)
                {
                    return releaseModePackageInfo.DatabaseVersion;
                }

                return FdcStaticData.DatabaseVersion;
            }
        }

        /// <summary>
        /// Returns the simulate all objects value for the current release mode
        /// </summary>
        public bool CurrentReleaseSimulateAllObjects
        {
            get
            {
                ReleaseModePackageInfo releaseModePackageInfo = CurrentReleaseMode;

                return releaseModePackageInfo != null && releaseModePackageInfo.SimulateAllObjects;
            }
        }

        /// <summary>
        /// Gets the name of the release mode for the currently executing database and acs/dmcs versions.
        /// </summary>
        public string CurrentReleaseModeName
        {
            get
            {
                ReleaseModePackageInfo releaseModePackageInfo = this.CurrentReleaseMode;

                if (releaseModePackageInfo != null)
                {
                    return releaseModePackageInfo.Name;
                }
                else
                {
                    // With no matching package the name falls back to major.minor of the local
                    // database, e.g. version 10.1.3 gives "10.1".
                    return FdcStaticData.DatabaseVersion.ToString(2);
                }
            }
        }

        /// <summary>
        /// Returns the release mode for the given supported acs version, supported dmcs version, and database version.
        /// </summary>
        public ReleaseModePackageInfo GetSupportedReleaseMode(int dmcsVersion, int acsVersion, Version stdVersion)
        {
            foreach (ReleaseModePackageInfo releaseMode in this.ReleaseModes)
            {
                // Package validation for device controllers on the 10.1 database version will search for release modes in the
                //  ACS/DMCS 10.1 package hierarchy rather than matching with a device controller. This is because no release mode
                //  packages were switchable to or from the ACS/DMCS versions releases in DMCS 10.1.
                if (stdVersion.Major == 10 && stdVersion.Minor == 1)
                {
                    if (releaseMode.AcsVersion == AcsVersionFor10_1
                        && releaseMode.DmcsVersion == DmcsVersionFor10_1
                        && releaseMode.DatabaseVersion.Equals(stdVersion, 2))
                    {
                        return releaseMode;
                    }
                }
                else
                {
                    // DMCS matches by device family, so any two versions up to the legacy
                    // threshold count as equal, while ACS must match exactly.
                    if (releaseMode.AcsVersion == acsVersion
                        && releaseMode.IsInDeviceFamily(dmcsVersion)
                        && releaseMode.DatabaseVersion.Equals(stdVersion, 2))
                    {
                        return releaseMode;
                    }
                }
            }

            // The first matching package in file order wins; with no match the callers fall back
            // to local database values.
            return null;
        }
    }
}
