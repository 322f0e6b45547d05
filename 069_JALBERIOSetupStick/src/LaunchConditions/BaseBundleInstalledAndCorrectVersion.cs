/*
 * Launch condition that passes only when a base bundle was passed in and its version equals the
 * required bundle version, so a missing base fails and so does a base with a different version.
 * The market name and market version are joined once in the constructor and reused by the log
 * lines and the failure text. That text differs for the two failing cases.
 */
using System;
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class BaseBundleInstalledAndCorrectVersion : LaunchCondition
    {
        #region Fields

        private string bundleName;
        private Version bundleVersion;
        private string baseMarketName;
        private string marketVersion;
        private string fullBaseName;
        private IBundle baseBundle;

        #endregion

        public BaseBundleInstalledAndCorrectVersion(ILog log, string bundleName, Version bundleVersion,
            string baseMarketName, string marketVersion, IBundle baseBundle) : base(log)
        {
            this.bundleName = bundleName;
            this.bundleVersion = bundleVersion;
            this.baseMarketName = baseMarketName;
            this.marketVersion = marketVersion;
            this.baseBundle = baseBundle;
            // Concatenation with a space character: market name "Suite" and market version "5"
            // give "Suite 5".
            this.fullBaseName = baseMarketName + ' ' + marketVersion;
        }

        public override string ExceptionMessage
        {
            get
            {
                // A base that is present but has the wrong version yields a
                // required-versus-installed text; a missing base yields a text saying the bundle
                // requires the base.
                if (baseBundle != null)
                {
                    return string.Format(Props.Resources.RequiredVersusInstalled,
                        fullBaseName + " (" + bundleVersion + ")",
                        baseBundle.Name + " (" + baseBundle.Version + ")");
                }
                else
                {
                    return string.Format(Props.Resources.AddonRequiresBundle,
                        bundleName, fullBaseName);
                }
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            if (baseBundle != null)
            {
                log.LogMessage(string.Format("Base bundle '{0}' ({1}) detected",
                    fullBaseName, baseBundle.Version));
            }
            else
            {
                log.LogMessage(@"Base bundle '" + fullBaseName + @"' not detected");
            }

            // The check is equality, not at-least: an installed 2.1 against a required 2.0 fails.
            return baseBundle != null && baseBundle.Version == bundleVersion;
        }
    }
}
