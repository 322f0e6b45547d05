/*
 * Fails the launch unless a base bundle was supplied and its version equals the required bundle
 * version exactly. The failure message depends on the case: with a bundle present it shows the
 * required and installed name and version side by side, and otherwise it says the add-on needs the
 * base.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class BaseBundleInstalledAndCorrectVersion : LaunchCondition
    {
        string bundleName;
        Version bundleVersion;
        string baseMarketName;
        string marketVersion;
        string fullBaseName;
        IBundle baseBundle;

        public BaseBundleInstalledAndCorrectVersion(ILog log, string bundleName, Version bundleVersion, string baseMarketName, string marketVersion, IBundle baseBundle) : base(log)
        {
            this.bundleName = bundleName;
            this.bundleVersion = bundleVersion;
            this.baseMarketName = baseMarketName;
            this.marketVersion = marketVersion;
            this.baseBundle = baseBundle;
            // Joined with one space, so "Suite" and "7" give "Suite 7", which appears in logs and
            // messages.
            this.fullBaseName = baseMarketName + " " + marketVersion;
        }

        public override string ExceptionMessage
        {
            get
            {
                if (baseBundle != null)
                {
                    return string.Format(
                        Properties.Resources.RequiredVersusInstalled,
                        string.Format("{0} ({1})", fullBaseName, bundleVersion),
                        string.Format("{0} ({1})", baseBundle.Name, baseBundle.Version));
                }
                else
                {
                    return string.Format(Properties.Resources.AddonRequiresBundle, bundleName, fullBaseName);
                }
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            bool isBundleInstalledAndCorrectVersion;

            if (baseBundle != null)
            {
                log.LogMessage(string.Format("Base bundle '{0}' ({1}) detected", fullBaseName, baseBundle.Version));
                // Version equality compares every component, so 1.2 and 1.2.0 count as different
                // because the missing build number is -1.
                isBundleInstalledAndCorrectVersion = baseBundle.Version == bundleVersion;
            }
            else
            {
                log.LogMessage("Base bundle '" + fullBaseName + "' not detected");
                isBundleInstalledAndCorrectVersion = false;
            }

            return isBundleInstalledAndCorrectVersion;
        }
    }
}
