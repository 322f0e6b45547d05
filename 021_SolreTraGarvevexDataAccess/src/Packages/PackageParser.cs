using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Xml;
using Trace = SolreTra.Garvevex.DataAccess.Trace;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Parses a package file for a package object
    /// </summary>
    public class PackageParser
    {
        /// <summary>
        /// Zip package entry file from which to get package meta information
        /// </summary>
        public const string PACKAGE_INFO_ENTRY_NAME = "meta.xml";

        /// <summary>
        /// XML element name for build number
        /// </summary>
        private const string BUILD_NUMBER_ELEMENT = "BuildNumber";

        /// <summary>
        /// XML element name for file pattern
        /// </summary>
        private const string FILE_PATTERN_ELEMENT = "FilePattern";

        /// <summary>
        /// XML element name for build date time
        /// </summary>
        private const string BUILD_DATE_TIME_ELEMENT = "BuildDateTime";

        /// <summary>
        /// XML element name for removeable flag
        /// </summary>
        private const string IS_REMOVEABLE_ELEMENT = "IsRemoveable";

        /// <summary>
        /// XML element name for description
        /// </summary>
        private const string DESCRIPTION_ELEMENT = "Description";

        /// <summary>
        /// XML element name for package name
        /// </summary>
        private const string NAME_ELEMENT = "Name";

        /// <summary>
        /// XML element name for hash
        /// </summary>
        private const string HASH_ELEMENT = "Hash";

        /// <summary>
        /// XML element name for type
        /// </summary>
        private const string TYPE_ELEMENT = "Type";

        /// <summary>
        /// Get the package info for the given package file/name
        /// </summary>
        /// <param name="currentPackageNameMap">Map of currently installed packages indexed by package name</param>
        /// <param name="packageFile">Name of the package file</param>
        /// <returns>A new package info. Not null.</returns> 
        public PackageInfo GetPackageInfo(IDictionary<string, IList<PackageInfo>> currentPackageNameMap, string packageFile)
        {
            // Stays null when the meta entry is missing or fails to parse, and then a bare invalid
            // PackageInfo is returned.
            PackageInfo packageInfo = null;
            try
            {
                using (ZipArchive packageZip = ZipFile.OpenRead(packageFile))
                {
                    packageInfo = CreatePackageInfo(packageZip, packageFile);
                    if (packageInfo != null)
                    {
                        // Runs before validation, because validators may depend on the extra data
                        // stored here.
                        packageInfo.PackageParser.StoreAdditionalInfo(packageZip, packageInfo);

                        // Throws if the meta file had no Name; the outer catch logs it, and the
                        // half-filled packageInfo is still returned without a validity check.
                        if (currentPackageNameMap.ContainsKey(packageInfo.Name.ToLower()))
                        {
                            IList<PackageInfo> sameNames = currentPackageNameMap[packageInfo.Name.ToLower()];

                            if (sameNames != null)
                            {
                                foreach (PackageInfo pi in sameNames)
                                {
                                    // A package matching a known one by both name and hash takes
                                    // that entry's state and skips the validator.
                                    if (pi.CompareHashTo(packageInfo) == 0)
                                    {
                                        packageInfo.UpdateFromPackage(pi);
                                        return packageInfo;
                                    }
                                }
                            }
                        }

                        PackageValidator pv = packageInfo.PackageValidator;
                        // Throws if the type has no validator; the catch below logs it and
                        // packageInfo stays invalid.
                        packageInfo.Valid = pv.ValidatePackage(packageInfo, packageZip);
                    }
                    else
                    {
                        Trace.WriteLine(System.Diagnostics.TraceLevel.Warning,
                                        "Package '" + packageFile + "' does not contain a meta file", GetType(),
                                        "GetPackageInfo");
                    }
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, GetType(), "GetPackageInfo");
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Could not open/close a zip file for '" + packageFile + "'", GetType(),
                                "GetPackageInfo");
            }
            if (packageInfo != null)
            {
                return packageInfo;
            }
            // Callers always get a non-null result; a package that could not be read comes back
            // invalid with only its location set.
            return new PackageInfo(packageFile);
        }

        /// <summary>
        /// Store addition information available from the package. Subsequent calls to IsValid on the PackageInfo object MAY
        /// rely on additional info set from this method.
        /// </summary>
        /// <param name="packageZip">Zip package stream</param>
        /// <param name="packageInfo">Package info</param>
        protected virtual void StoreAdditionalInfo(ZipArchive packageZip, PackageInfo packageInfo)
        {
        }

        /// <summary>
        /// Create package info from package meta file
        /// </summary>
        /// <param name="packageZip">Zip package stream</param>
        /// <param name="packageLocation">Package location to pass into PackageInfo ctor</param>
        /// <returns>Package info</returns>
        private PackageInfo CreatePackageInfo(ZipArchive packageZip, string packageLocation)
        {
            try
            {
                // An exact path match is tried first. The scan below then accepts the file name in
                // any folder, with case ignored.
                ZipArchiveEntry packageInfoMetaEntry = packageZip.GetEntry(PACKAGE_INFO_ENTRY_NAME);
                if (packageInfoMetaEntry == null)
                {
                    foreach (ZipArchiveEntry entries in packageZip.Entries)
                    {
                        if (
                            entries.Name.Equals(PACKAGE_INFO_ENTRY_NAME,
                                                StringComparison.CurrentCultureIgnoreCase))
                        {
                            packageInfoMetaEntry = entries;
                            break;
                        }
                    }
                }
                if (packageInfoMetaEntry != null)
                {
                    using (Stream packageInfoMetaStream = packageInfoMetaEntry.Open())
                    {
                        return ParsePackageInfo(packageLocation, packageInfoMetaStream);
                    }
                }
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, GetType(), "CreatePackageInfo");
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Could not get contents of package " + packageLocation + "'", GetType(),
                                "CreatePackageInfo");
            }
            // Open and parse errors are logged and turn into null, so GetPackageInfo treats them
            // like a missing meta file.
            return null;
        }

        private PackageInfo ParsePackageInfo(string packageLocation, Stream source)
        {
            PackageInfo packageInfo = null;

            XmlDocument doc = new XmlDocument();
            // No resolver means external DTDs and entities in the package's XML are never fetched.
            doc.XmlResolver = null;
            doc.Load(source);

            XmlNode root = doc.DocumentElement;

            // A missing Type element throws here rather than returning null; InnerText is never
            // null for an element that exists.
            string type = root[TYPE_ELEMENT].InnerText;
            if (type != null)
            {
                // An unknown type name throws, while a known type with no PackageInfo factory
                // returns null and ends parsing.
                PackageType packageType = (PackageType)Enum.Parse(typeof(PackageType), type);
                packageInfo = packageType.CreatePackageInfo(packageLocation);
                packageInfo.Type = type;
            }
            if (packageInfo == null)
            {
                // Not created
                return null;
            }

            if (root[HASH_ELEMENT] != null)
            {
                packageInfo.Hash = root[HASH_ELEMENT].InnerText;
            }
            if (root[NAME_ELEMENT] != null)
            {
                packageInfo.Name = root[NAME_ELEMENT].InnerText;
            }
            
            if (root[DESCRIPTION_ELEMENT] != null)
            {
                packageInfo.Description = root[DESCRIPTION_ELEMENT].InnerText;
            }
            if (root[IS_REMOVEABLE_ELEMENT] != null)
            {
                // Boolean.Parse takes only "True" or "False" in any case, with surrounding spaces
                // allowed; values like "1" throw and the whole parse fails.
                packageInfo.Removeable = Boolean.Parse(root[IS_REMOVEABLE_ELEMENT].InnerText);
            }
            if (root[BUILD_DATE_TIME_ELEMENT] != null)
            {
                try
                {
                    packageInfo.SetBuildDateTime(root[BUILD_DATE_TIME_ELEMENT].InnerText);
                }
                catch (FormatException e)
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, GetType(), "ParsePackageInfo");
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "Could not parse build date time from package", GetType(),
                                    "ParsePackageInfo");
                }
            }
            if (root[BUILD_NUMBER_ELEMENT] != null)
            {
                // A malformed build number throws and fails the whole parse, unlike a bad build
                // date, which is only logged.
                packageInfo.BuildNumber = root[BUILD_NUMBER_ELEMENT].InnerText;
            }
            if (root[FILE_PATTERN_ELEMENT] != null)
            {
                packageInfo.FilePattern = root[FILE_PATTERN_ELEMENT].InnerText;
            }
            return packageInfo;
        }
    }
}
