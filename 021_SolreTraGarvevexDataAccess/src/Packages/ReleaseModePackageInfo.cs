using System;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;
using SolreTra.Garvevex.DataAccess.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Update manifest package info
    /// </summary>
    public class ReleaseModePackageInfo : PackageInfo
    {
        /// <summary>
        /// Database 'prefix'
        /// </summary>
        private const string FDB_CONTROL = "FDB_Control";

        /// <summary>
        /// The extension used on the simulation dll
        /// </summary>
        private const string DLL_EXTENSION = "dll";

        /// <summary>
        /// The extension used on database backups
        /// </summary>
        private const string DATABASE_EXTENSION = "bak";
        /// <summary>
        /// A DMCS version less than 9.6.1 represents legacy reference objects
        /// As stated in the DMCS Life Cycle document "Only reference objects set to use the legacy version. The DMCS life cycle SVN folder does not have a period at the end of the filenames.
        /// New reference object use a three digit version with periods between the digits."
        /// </summary>
        private const int DMCS_LEGACY_USAGE = 64;
        /// <summary>
        /// The DMCS version for field controllers.
        /// </summary>
        private const int DMCS_FIELD_CONTROLLER = 65;

        /// <summary>
        /// Is the device controllers ready to switch/revert to this database
        /// </summary>
        private bool switchable;

        /// <summary>
        /// ACS version supported by the update manifest
        /// </summary>
        private int acsVersion;

        /// <summary>
        /// DMCS version supported by the update manifest
        /// </summary>
        private int dmcsVersion;

        /// <summary>
        /// Database version supported by the update manifest
        /// </summary>
        private Version databaseVersion = new Version();

        /// <summary>
        /// If true, the simulation engine will create simulations for all objects instead of just special objects
        /// </summary>
        private bool simulateAllObjects;

        /// <summary>
        /// Create an update manifest package info
        /// </summary>
        /// <param name="packageLocation">The file path for the package</param>
        public ReleaseModePackageInfo(string packageLocation)
            : base(packageLocation)
        {

        }

        /// <summary>
        /// Gets/Sets the acsVersion
        /// </summary>
        public int AcsVersion
        {
            get { return acsVersion; }
            set { acsVersion = value; }
        }

        /// <summary>
        /// Gets/Sets the dmcsVersion
        /// </summary>
        public int DmcsVersion
        {
            get { return dmcsVersion; }
            set { dmcsVersion = value; }
        }

        /// <summary>
        /// Gets/Sets the databaseVersion
        /// </summary>
        public Version DatabaseVersion
        {
            get { return databaseVersion; }
            set { databaseVersion = value; }
        }

        /// <summary>
        /// Gets/Sets whether the device is ready to switch to this release mode 
        /// </summary>
        public bool IsSwitchable
        {
            get { return switchable; }
            set { switchable = value; }
        }

        /// <summary>
        /// Generates the expected name of the database in FDC
        /// </summary>
        public string DatabaseName
        {
            // Dots in the name become underscores: name "10.2" gives "FDB_Control_10_2". A null
            // Name throws.
            get { return string.Format("{0}_{1}", FDB_CONTROL, ReplaceUnFunCharacters(Name)); }
        }

        /// <summary>
        /// Generates the expected name of the database file
        /// </summary>
        public string DatabaseFileName
        {
            get { return string.Format("{0}.{1}", DatabaseName, DATABASE_EXTENSION); }
        }

        /// <summary>
        /// Generates the expected name of the simulation dll for this package
        /// </summary>
        public string SimulationDllFileName
        {
            // Example: prefix P, database 10.2, ACS 70, DMCS 66 gives "P10.2_70_66.dll". Only
            // major.minor of the database version is used.
            get { return string.Format("{0}{1}_{2}_{3}.{4}", CCTConfiguration.GetProperty("da.simulationengine"), databaseVersion.ToString(2), acsVersion, dmcsVersion, DLL_EXTENSION); }
        }

        /// <summary>
        /// Gets/Sets if all objects should be simulated by the simulation engine (defaults to only certain objects simulation)
        /// </summary>
        public bool SimulateAllObjects 
        {
            get { return simulateAllObjects; }
            set { simulateAllObjects = value; }
        }

        /// <summary>
        /// Replaces characters that are not Functional (i.e. no ability to read or write character on a device)
        /// </summary>
        /// <param name="s">string to replace characters from</param>
        /// <returns>string with replaced unfun characters</returns>
        private string ReplaceUnFunCharacters(string s)
        {
            return s.Replace(".", "_");
        }

        /// <summary>
        /// Normalizes a DMCS version: versions up to the legacy usage version map to the field controller version
        /// </summary>
        public static int NormalizeDmcsVersion(int dmcs)
        {
            // Everything at or below 64 maps to 65, so 64 and 65 fall in the same family while 66
            // and above stand alone; zero and negatives also map to 65.
            if (dmcs > DMCS_LEGACY_USAGE)
            {
                return dmcs;
            }
            else
            {
                return DMCS_FIELD_CONTROLLER;
            }
        }

        /// <summary>
        /// Checks if this object's dmcs is in the same "device family" as the given dmcs,
        /// comparing the normalized versions.
        /// </summary>
        public bool IsInDeviceFamily(int dmcs)
        {
            // Both sides are normalized, so a package with DMCS 40 matches a controller reporting
            // 65.
            return NormalizeDmcsVersion(dmcsVersion) == NormalizeDmcsVersion(dmcs);
        }
    }
}
