/*
 * Turns IEnvironment values into display text: an OS name from the Windows version and the server
 * flag, a .NET 4 label from Net4Version, and an update or service pack label from
 * WindowsUpdateLevel. Each call reads these properties afresh, so every use of Net4Version or
 * WindowsUpdateLevel repeats its registry or engine lookup.
 */
using System;

namespace JALBERIO.Setup.Stick
{
    public static class IEnvironmentExtensions
    {
        /// <summary>
        /// Only major version 10 and versions 6.1 to 6.3 are named; anything else, such as 6.0,
        /// gives the fallback text.
        /// </summary>
        public static string GetOsName(this IEnvironment environment)
        {
            if (environment.WindowsVersion.Major == 10)
            {
                return environment.IsServerOs ? "Windows Server 2016" : "Windows 10";
            }

            if (environment.WindowsVersion.Major == 6 && environment.WindowsVersion.Minor == 3)
            {
                return !environment.IsServerOs ? "Windows 8.1" : "Windows Server 2012 R2";
            }

            if (environment.WindowsVersion.Major == 6 && environment.WindowsVersion.Minor == 2)
            {
                return !environment.IsServerOs ? "Windows 8" : "Windows Server 2012";
            }

            if (environment.WindowsVersion.Major == 6 && environment.WindowsVersion.Minor == 1)
            {
                return !environment.IsServerOs ? "Windows 7" : "Windows Server 2008 R2";
            }

            return "Unknown Windows version";
        }

        /// <summary>
        /// Builds the label from the version parts and leaves off trailing zeros: 4.6.2 gives ".NET
        /// 4.6.2", 4.7.0 gives ".NET 4.7" and 4.0 gives ".NET 4". Build is only shown when Minor is
        /// above 0.
        /// </summary>
        public static string GetNet4VersionName(this IEnvironment environment)
        {
            if (environment.Net4Version.Major == 0)
            {
                return "None";
            }

            string net4VersionName = ".NET " + environment.Net4Version.Major;
            if (environment.Net4Version.Minor > 0)
            {
                net4VersionName += "." + environment.Net4Version.Minor;
                if (environment.Net4Version.Build > 0)
                {
                    net4VersionName += "." + environment.Net4Version.Build;
                }
            }

            return net4VersionName;
        }

        public static string GetWindowsUpdateName(this IEnvironment environment)
        {
            if (environment.WindowsVersion.Major == 10)
            {
                return environment.WindowsUpdateLevel > 4 ? "Update " + environment.WindowsUpdateLevel :
                    (environment.WindowsUpdateLevel == 4 ? "Fall Creators Update" :
                    (environment.WindowsUpdateLevel == 3 ? "Creators Update" :
                    (environment.WindowsUpdateLevel == 2 ? "Anniversary Update" :
                    (environment.WindowsUpdateLevel == 1 ? "November Update" : String.Empty))));
            }

            // On Windows 6.2 and 6.3 a level above 0 reads as "Update N". Older versions read it
            // as a service pack, so level 1 on 6.1 gives "Service Pack 1", and level 0 gives an
            // empty string.
            return environment.WindowsVersion.Major == 6
                       && environment.WindowsVersion.Minor > 1
                       && environment.WindowsUpdateLevel > 0 ? "Update " + environment.WindowsUpdateLevel :
                (environment.WindowsUpdateLevel > 0 ? "Service Pack " + environment.WindowsUpdateLevel : String.Empty);
        }
    }
}
