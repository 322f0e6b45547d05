/*
 * Fills the release-mode fields of a ReleaseModePackageInfo from its package zip.
 * PackageParser.GetPackageInfo calls this hook after the meta file has produced the info, and
 * before the info is matched against known packages or validated. Each zip entry is checked by
 * file name, ignoring case. release.xml supplies the database, ACS and DMCS versions and the
 * optional simulate-all flag, and fdb_control.bak marks the package switchable. ReleaseModeCache
 * later picks release modes by these values.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Xml;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;
using Trace = SolreTra.Garvevex.DataAccess.Trace;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Parses a package file for a package object
    /// </summary>
    public class ReleaseModePackageParser : PackageParser
    {
        /// <summary>
        /// Zip package entry file from which to get package meta information
        /// </summary>
        public const string RELEASE_INFO_ENTRY_NAME = "release.xml";

        public const string CLASS_CACHE_ENTRY_NAME = "classCache.xml";
        public const string DATABASE_ENTRY_NAME = "fdb_control.bak";
        public const string SIMULATION_ENTRY_NAME = "cctsimmce.dll";

        /// <summary>
        /// XML element name for acs version.
        /// </summary>
        private const string ACS_VERSION_ELEMENT = "AcsVersion";
        /// <summary>
        /// XML element name for dmcs version.
        /// </summary>
        private const string DMCS_VERSION_ELEMENT = "DmcsVersion";
        /// <summary>
        /// XML element name for database version
        /// </summary>
        private const string DATABASE_VERSION_ELEMENT = "DatabaseVersion";
        /// <summary>
        /// XML element name for optional simulate all objects flag
        /// </summary>
        private const string SIMULATE_ALL_OBJECTS = "SimulateAllObjects";


        protected override void StoreAdditionalInfo(ZipArchive packageZip, PackageInfo packageInfo)
        {
            // Infos of any other type are returned unchanged.
            if (!(packageInfo is ReleaseModePackageInfo))
            {
                // Wrong package info type
                return;
            }
            ReleaseModePackageInfo updatePackageInfo = (ReleaseModePackageInfo)packageInfo;

            try
            {
                // Entries are matched on Name, which excludes the folder path, so a release.xml
                // inside a subfolder also matches; if several match, the last one read wins.
                foreach (ZipArchiveEntry entries in packageZip.Entries)
                {
                    if (entries.Name.Equals(RELEASE_INFO_ENTRY_NAME, StringComparison.CurrentCultureIgnoreCase))
                    {
                        using (Stream packageInfoMetaStream = entries.Open())
                        {
                            XmlDocument doc = new XmlDocument();
                            // A null resolver stops the load from fetching external DTDs or
                            // entities.
                            doc.XmlResolver = null;
                            doc.Load(packageInfoMetaStream);

                            XmlNode root = doc.DocumentElement;

                            // If any of the three version elements is missing, the indexer returns
                            // null and the outer catch handles the exception. Values already
                            // stored are kept; for example, the database version set here survives
                            // a missing AcsVersion.
                            string databaseVersionString = root[DATABASE_VERSION_ELEMENT].InnerText;
                            Version databaseVersion = VersionHelper.Parse(databaseVersionString);
                            updatePackageInfo.DatabaseVersion = databaseVersion;

                            string acsString = root[ACS_VERSION_ELEMENT].InnerText;
                            string dmcsString = root[DMCS_VERSION_ELEMENT].InnerText;

                            // A non-numeric ACS or DMCS value is only logged. If ACS parses but
                            // DMCS does not, the new ACS is kept and DMCS keeps its previous
                            // value. An OverflowException is not caught here and falls to the
                            // outer catch.
                            try
                            {
                                updatePackageInfo.AcsVersion = int.Parse(acsString);
                                updatePackageInfo.DmcsVersion = int.Parse(dmcsString);
                            }
                            catch (FormatException e)
                            {
                                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, GetType(), "StoreAdditionalInfo");
                                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "ACS/DMCS version of package '" + updatePackageInfo.Name + "' is not in a numerical format", GetType(),
                                    "StoreAdditionalInfo");
                            }

                            string simulateAllObjectsString = string.Empty;
                            if (root[SIMULATE_ALL_OBJECTS] != null)
                            {
                                simulateAllObjectsString = root[SIMULATE_ALL_OBJECTS].InnerText;
                            }
                            // An absent or empty element gives false without calling XmlConvert.
                            // XmlConvert.ToBoolean accepts "true"/"1" and "false"/"0"; any other
                            // text throws to the outer catch after the versions are already
                            // stored.
                            updatePackageInfo.SimulateAllObjects = !string.IsNullOrEmpty(simulateAllObjectsString) && XmlConvert.ToBoolean(simulateAllObjectsString);
                        }
                    }
                    else if (entries.Name.Equals(DATABASE_ENTRY_NAME, StringComparison.CurrentCultureIgnoreCase))
                    {
                        // Only the presence of this entry matters; its contents are not read.
                        updatePackageInfo.IsSwitchable = true;
                    }
                }
            }
            catch (Exception e)
            {
                // Failures are logged and swallowed, so GetPackageInfo still receives the partly
                // filled info and goes on to match and validate it.
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, GetType(), "StoreAdditionalInfo");
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Could not get contents of package '" + updatePackageInfo.Name + "'", GetType(),
                            "StoreAdditionalInfo");
            }
        }
    }
}
