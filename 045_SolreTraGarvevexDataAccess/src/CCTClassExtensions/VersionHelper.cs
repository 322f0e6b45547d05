using System;
using System.Linq;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
    /// <summary>
    /// Allows us to parse version numbers and perform comparisons of strings of different lengths.
    /// </summary>
    public static class VersionHelper
    {
        /// <summary>
        /// Parses a string into a <see cref="Version"/> class instance.
        /// </summary>
        /// <param name="version">The string to parse.</param>
        public static Version Parse(string version)
        {
            // Reads up to four components; any extra components are dropped.
            return VersionHelper.Parse(version, 4);
        }

        /// <summary>
        /// Parses a string into a <see cref="Version"/> class instance.
        /// </summary>
        /// <param name="version">The string to parse.</param>
        /// <param name="count">The maximum number of components to read.</param>
        public static Version Parse(string version, int count)
        {
            if (count < 2 || count > 4)
            {
                throw new ArgumentOutOfRangeException("count must be no less than 2 and no greater than 4");
            }

            // Components past count are ignored before parsing, so "1.2.3.4.x" with count 4
            // parses. Any non-numeric component that is kept throws FormatException.
            int[] parts = version.Split('.').Take(count).Select(s => int.Parse(s)).ToArray();

            // "7" gives one part and is rejected, because Version needs at least major and minor.
            if (parts.Length < 2)
            {
                throw new ArgumentException("version must have at least two components");
            }
            else if (parts.Length >= 4)
            {
                return new Version(parts[0], parts[1], parts[2], parts[3]);
            }
            else if (parts.Length == 3)
            {
                return new Version(parts[0], parts[1], parts[2]);
            }
            else
            {
                // Two parts leave Build and Revision at -1, so 3.1 is less than 3.1.0 under
                // Version ordering.
                return new Version(parts[0], parts[1]);
            }
        }

        /// <summary>
        /// Determines whether one <see cref="Version"/> class instance is equal to
        /// another, up to a given amount of components. This is different from 
        /// <code>Object.Equals()</code> because we aren't checking all of the
        /// components in the version numbers.
        /// Example: v1 = 3.1.60, v2 = 3.1.0 -> v1.Equals(v2, 2) == true
        /// </summary>
        /// <param name="v1">A <see cref="Version"/> object.</param>
        /// <param name="v2">A <see cref="Version"/> object.</param>
        /// <param name="count">The number of components to check.</param>
        public static bool Equals(this Version v1, Version v2, int count)
        {
            // A count of 1 compares only Major; "3.1" and "3.9" are equal at count 1.
            if (count < 1 || count > 4)
            {
                throw new ArgumentOutOfRangeException("count must be no less than 1 and no greater than 4");
            }

            if (v1.Major != v2.Major)
            {
                return false;
            }
            else if (count > 1 && v1.Minor != v2.Minor)
            {
                return false;
            }
            else if (count > 2 && v1.Build != v2.Build)
            {
                return false;
            }
            else if (count > 3 && v1.Revision != v2.Revision)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Returns the minimum of one <see cref="Version"/> class instance than another.
        /// </summary>
        /// <param name="v1">A <see cref="Version"/> object.</param>
        /// <param name="v2">A <see cref="Version"/> object.</param>
        public static Version Min(Version v1, Version v2)
        {
            // On a tie v1 is returned. A null argument follows Version operator rules, where null
            // is less than any version.
            return v1 <= v2 ? v1 : v2; 
        }

        /// <summary>
        /// Returns the maximum of one <see cref="Version"/> class instance than another.
        /// </summary>
        /// <param name="v1">A <see cref="Version"/> object.</param>
        /// <param name="v2">A <see cref="Version"/> object.</param>
        public static Version Max(Version v1, Version v2)
        {
            // On a tie v1 is returned.
            return v1 >= v2 ? v1 : v2;
        }
    }
}
