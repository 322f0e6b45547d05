/*
 * Carries the feature name, feature version and status that LicensingManager hands to
 * LicenseUpdated handlers after a license change.
 */
using System;

namespace Evvedor.Ui.ExternalInterface.MLDA.Impl
{
    public class LicenseUpdatedEventArgs : EventArgs
    {
        public LicenseUpdatedEventArgs(string featureName, string featureVersion, string status)
        {
            FeatureName = featureName;
            Status = status;
            FeatureVersion = featureVersion;
        }

        public string FeatureName { get; set; }

        public string FeatureVersion { get; set; }

        /// <summary>
        /// Only the status is fixed once the object is built.
        /// </summary>
        public string Status { get; private set; }
    }
}
