using System;
using System.Collections.Generic;
using System.IO;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>
    /// The configuration as the newer code names it: every CCTConfiguration setting, plus the
    /// BACnet/SC certificate, class cache and device package settings (optional parameters).
    /// </summary>
    public class Configuration : CCTConfiguration
    {
        private static string Optional(string name, string defaultValue)
        {
            try
            {
                string value = GetProperty(name);
                return string.IsNullOrEmpty(value) ? defaultValue : value;
            }
            catch (ApplicationException)
            {
                return defaultValue;
            }
        }

        /// <summary>The store the BACnet/SC operational certificates are looked up in.</summary>
        public static string SCCertificateStore
        {
            get { return Optional("da.SCCertificateStore", "My"); }
        }

        /// <summary>A certificate file to use instead of the store.</summary>
        public static string SCCertificatePath
        {
            get { return Optional("da.SCCertificatePath", string.Empty); }
        }

        public static string SCCertificateFriendlyName
        {
            get { return Optional("da.SCCertificateFriendlyName", string.Empty); }
        }

        /// <summary>The issuer certificate files, separated by ';'.</summary>
        public static IEnumerable<string> SCIssuerCertificatePaths
        {
            get { return Optional("da.SCIssuerCertificatePaths", string.Empty).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries); }
        }

        public static int MaxBACnetSCIssuerCertificates
        {
            get { return int.Parse(Optional("da.MaxBACnetSCIssuerCertificates", "2")); }
        }

        /// <summary>Where class caches are kept; default ClassCache under the documents folder.</summary>
        public static string ClassCacheDirectory
        {
            get { return Optional("da.ClassCacheDirectory", Path.Combine(DocumentsPath, "ClassCache")); }
        }

        /// <summary>Where device packages are kept; default DevicePackages under the documents folder.</summary>
        public static string DevicePackagesPath
        {
            get { return Optional("da.DevicePackagesPath", Path.Combine(DocumentsPath, "DevicePackages")); }
        }

        /// <summary>The read-attribute timeout (ms) while code is downloaded; the radio code setting.</summary>
        public static int DownloadCodeReadAttrTimeout
        {
            get { return DownloadRadioCodeReadAttrTimeout; }
        }
    }

    /// <summary>Starts and stops the data layer for a client (the newer name of CCTDataAccess).</summary>
    public static class DataAccess
    {
        private const int ThreadCount = 4;

        /// <summary>The host's class cache provider; without one the class cache directory is used.</summary>
        public static SolreTra.GarvevexIII.Objects.IBehaviorProvider BehaviorProvider { get; set; }

        public static DataTypes.StatusResult Start(string[] configParams, StateMachineEngine.ICommunication communicationBridge)
        {
            return CCTDataAccess.Start(communicationBridge, configParams, ThreadCount);
        }

        public static void Stop()
        {
            CCTDataAccess.Stop();
        }
    }
}
