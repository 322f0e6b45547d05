using System;
using System.Globalization;
using System.Text;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Provides basic information for a package file or database entry
    /// </summary>
    public class PackageInfo
    {
        /// <summary>
        /// Build date time format expected in package
        /// </summary>
        public static string BUILD_DATE_TIME_FORMAT = "yyyy'-'MM'-'dd'T'HH':'mm':'ss";

        /// <summary>
        /// Where the file is located. Null if it doesn't have a location
        /// </summary>
        private readonly string path;

        /// <summary>
        /// The unique id for the package. Null if the package has never been installed
        /// </summary>
        private string id;

        /// <summary>
        /// Hash of the package
        /// </summary>
        private string hash;

        /// <summary>
        /// User's name of the package
        /// </summary>
        private string name;

        /// <summary>
        /// The type of package
        /// </summary>
        private string type;

        /// <summary>
        /// User's description of the package
        /// </summary>
        private string description;

        /// <summary>
        /// Whether the package is removeable
        /// </summary>
        private bool isRemoveable;

        /// <summary>
        /// Build date of the package
        /// </summary>
        private DateTime buildDateTime = DateTime.MinValue;

        /// <summary>
        /// Build number of the package
        /// </summary>
        private int[] buildNumber;

        /// <summary>
        /// The state of validation of this package
        /// </summary>
        private PackageValidationState validationState;
        
        /// <summary>
        /// The state of installation of the package
        /// </summary>
        private PackageInstallState installState;

        /// <summary>
        /// A regex pattern to be used to match against a file name to attach this package to a job object
        /// </summary>
        private string filePattern;

        /// <summary>
        /// Create a package info to be used by the system
        /// </summary>
        /// <param name="packageLocation">The local path or url location of the package</param>
        public PackageInfo(string packageLocation)
        {
            // A null location is rejected up front, so Location is null only for entries built
            // from a database id.
            if (packageLocation == null)
            {
                throw new NullReferenceException("packageLocation cannot be null");
            }
            // A file-based package starts unvalidated and with an unknown install state;
            // GetPackageInfo later sets Valid from the validator or copies the state from a known
            // package.
            path = packageLocation;
            id = null;
            installState = PackageInstallState.UNKNOWN;
            validationState = PackageValidationState.INVALID;
        }

        /// <summary>
        /// Create a package info from a database entry
        /// </summary>
        /// <param name="id">Unique id of the entry</param>
        /// <param name="installState">Whether the package is installed or not</param>
        public PackageInfo(string id, PackageInstallState installState)
        {
            // A database entry always has an id, which is what UpdateFromPackage requires of its
            // source.
            if (id == null)
            {
                throw new NullReferenceException("id cannot be null");
            }
            path = null;
            this.id = id;
            this.installState = installState;
            // Database entries are never re-checked against a file, so installed ones count as
            // valid and all others as missing.
            this.validationState =
                installState == PackageInstallState.INSTALLED
                    ? PackageValidationState.VALID
                    : PackageValidationState.MISSING;
        }

        /// <summary>
        /// Get where the file is located. Null if it doesn't have a location
        /// </summary>
        public string Location
        {
            get { return path; }
        }

        /// <summary>
        /// Gets the unique id for the package. Null if the package has never been installed
        /// </summary>
        public string Id
        {
            get { return id; }
        }

        /// <summary>
        /// The hash of the package file
        /// </summary>
        public string Hash
        {
            get { return hash; }
            set { hash = value; }
        }

        /// <summary>
        /// Get name of the package. Null if the name hasn't been initialized.
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Get type of package. Null if the type hasn't been initialized.
        /// </summary>
        public string Type
        {
            get { return type; }
            set { type = value; }
        }

        /// <summary>
        /// Get description of the package. Null if the description hasn't been initialized.
        /// </summary>
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        /// <summary>
        /// Get whether the package is removable. Default value is false.
        /// </summary>
        public bool Removeable
        {
            get { return isRemoveable; }
            set { isRemoveable = value; }
        }

        /// <summary>
        /// Get the date and time of the build. Default value is DateTime.MinValue.
        /// </summary>
        /// <returns>The date and time of the build</returns>
        public DateTime GetBuildDateTime()
        {
            return buildDateTime;
        }

        /// <summary>
        /// Set the date and time of the build with a string. The format of the string must
        /// be specified in PackageInfo.BUILD_DATE_TIME_FORMAT.
        /// </summary>
        /// <param name="s">The date and time string</param>
        public void SetBuildDateTime(string s)
        {
            // ParseExact with the invariant culture accepts only the exact pattern, e.g.
            // "2015-03-09T14:05:00"; any other shape throws FormatException, which
            // ParsePackageInfo catches and logs.
            buildDateTime = DateTime.ParseExact(s, PackageInfo.BUILD_DATE_TIME_FORMAT, DateTimeFormatInfo.InvariantInfo);
        }

        /// <summary>
        /// Set the build number
        /// </summary>
        public string BuildNumber
        {
            set
            {
                if (value == null)
                {
                    throw new NullReferenceException("New build number cannot be null");
                }
                // "1.2.30" becomes {1, 2, 30}. A non-numeric or empty part such as "1..2" makes
                // int.Parse throw and leaves buildNumber unchanged.
                string[] buildParts = value.Split('.');
                buildNumber = new int[buildParts.Length];
                for (int i = 0; i < buildParts.Length; i++)
                {
                    buildNumber[i] = int.Parse(buildParts[i]);
                }
            }
        }

        /// <summary>
        /// Get the state of validation of this package
        /// </summary>
        public PackageValidationState ValidationState
        {
            get { return validationState; }
        }

        /// <summary>
        /// Get whether the package is valid or not
        /// </summary>
        public bool Valid
        {
            get { return validationState == PackageValidationState.VALID; }
            set
            {
                validationState = value ? PackageValidationState.VALID : PackageValidationState.INVALID;
            }
        }

        /// <summary>
        /// Get/Set whether the package is installed
        /// </summary>
        public PackageInstallState InstallState
        {
            get { return installState; }
            set { installState = value; }
        }

        /// <summary>
        /// Get/set the regular expression to identify files to associate with this package. Null if this package shouldn't be used
        /// for associate of files.
        /// </summary>
        public string FilePattern
        {
            get { return filePattern; }
            set { filePattern = value; }
        }

        /// <summary>
        /// Retrieves the build number as a '.' delimited string
        /// </summary>
        public string BuildNumberString
        {
            get
            {
                if (buildNumber == null)
                {
                    return null;
                }
                // Rebuilt from the parsed integers, so leading zeros are lost: "01.02" comes back
                // as "1.2".
                StringBuilder sb = new StringBuilder();
                for(int i = 0; i < buildNumber.Length; i++)
                {
                    sb.Append(buildNumber[i]);
                    if (i < (buildNumber.Length - 1))
                    {
                        sb.Append('.');
                    }
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Retrieves the PackageValidator for this PackageInfo based on type
        /// </summary>
        public PackageValidator PackageValidator
        {
            get
            {
                // Enum.Parse throws if Type is null or names no PackageType; for a known type that
                // has no validator the helper returns null.
                PackageType type = (PackageType)Enum.Parse(typeof(PackageType), this.type);
                return type.GetPackageValidator();
            }
        }

        /// <summary>
        /// Retrieves the PackageParser for this PackageInfo based on type
        /// </summary>
        public PackageParser PackageParser
        {
            get
            {
                // Parsed from Type on every access and throws the same way as PackageValidator;
                // GetPackageInfo relies on Type having been set by ParsePackageInfo.
                PackageType type = (PackageType)Enum.Parse(typeof(PackageType), this.type);
                return type.GetPackageParser();
            }
        }

        /// <summary>
        /// Compares names ignoring case, matching the lower-cased keys GetPackageInfo uses to look
        /// packages up.
        /// </summary>
        public int CompareNameTo(PackageInfo p)
        {
            if (p == null)
            {
                throw new NullReferenceException("p cannot be null");
            }
            return String.Compare(Name, p.Name, true);
        }

        /// <summary>
        /// If either hash is missing the result is -1, so a package with no hash is never treated
        /// as equal to another, not even to itself.
        /// </summary>
        public int CompareHashTo(PackageInfo p)
        {
            if (p == null)
            {
                throw new NullReferenceException("p cannot be null");
            }
            if (Hash == null || p.Hash == null)
            {
                return -1;
            }
            return String.Compare(Hash, p.Hash, true);
        }

        /// <summary>
        /// Update currently installed file with properties from package
        /// </summary>
        /// <param name="p">package to update from</param>
        public void UpdateFromPackage(PackageInfo p)
        {
            if (p == null)
            {
                throw new NullReferenceException("p cannot be null");
            }
            if (p.Id == null)
            {
                throw new ArgumentException("The known package must have a database id");
            }
            // The id, install state, removable flag and validation state always come from the
            // known package. Build data, description and file pattern are copied only where this
            // instance still holds its default.
            id = p.id;
            installState = p.installState;
            
            // DateTime.MinValue is the marker for a build time that was never set or failed to
            // parse.
            if (buildDateTime == DateTime.MinValue)
            {
                buildDateTime = p.buildDateTime;
            }
            if (buildNumber == null)
            {
                buildNumber = p.buildNumber;
            }
            if (description == null)
            {
                description = p.description;
            }
            if (filePattern == null)
            {
                filePattern = p.filePattern;
            }
            isRemoveable = p.isRemoveable;
            validationState = p.validationState;
        }
    }
}
