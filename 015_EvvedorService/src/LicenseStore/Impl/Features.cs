/*
 * Plain description of an installable feature: name and version, product and base product it
 * belongs to, grace data, install history and count limits. Nothing here checks or derives any
 * value.
 */
using System;

namespace Evvedor.Service.LicenseStore.Impl
{
    public class Features
    {
        public string FeatureId { get; set; }

        public string Name { get; set; }

        public string Version { get; set; }

        public string FeatureDescription { get; set; }

        /// <summary>
        /// GraceStatus is a bare int with no range check here, and GraceLicense is free text.
        /// </summary>
        public int GraceStatus { get; set; }

        public string GraceLicense { get; set; }

        public string ProductName { get; set; }

        public string ProductVersion { get; set; }

        public string BaseProductName { get; set; }

        public string BaseProductVersion { get; set; }

        public string BaseProductDisplayName { get; set; }

        public string InstalledOn { get; set; }

        public string UnInstalledOn { get; set; }

        public bool IsInstalled { get; set; }

        public bool IsLicenseHistory { get; set; }

        /// <summary>
        /// MaxCount and ConnectedCount are independent ints; nothing here keeps ConnectedCount
        /// within MaxCount.
        /// </summary>
        public int MaxCount { get; set; }

        public bool IsStackableLicense { get; set; }

        public int ConnectedCount { get; set; }
    }
}
