/*
 * Reads three port numbers from the application's appSettings once, on the first access to
 * Instance, and derives the URL scheme from them. Each port falls back to a fixed default when its
 * key is absent: 80 for SiteDirectorPort and NonSecurePort, and 443 for SecurePort. The values
 * never change after construction, so every reader shares the same snapshot for the life of the
 * process.
 */
using System;
using System.Configuration;

namespace SolreTra.Garvevex
{
	public class UrlSettings
	{
		private const string SiteDirectorPortConfig = "SiteDirectorPort";
		private const string NonSecurePortConfig = "NonSecurePort";
		private const string SecurePortConfig = "SecurePort";
		private const int DefaultSiteDirectorPortNumber = 80;
		private const int DefaultNonSecurePortNumber = 80;
		private const int DefaultSecurePortNumber = 443;

        /// <summary>
        /// Lazy defers the configuration reads until Instance is first used, so a present but
        /// non-numeric value surfaces as an exception on that first access rather than at startup.
        /// </summary>
        public static readonly Lazy<UrlSettings> Lazy =
            new Lazy<UrlSettings>(() => new UrlSettings());

        public static UrlSettings Instance => Lazy.Value;

        public int SiteDirectorPort { get; private set; }

        public int NoneSecurePort { get; private set; }

        public int SecurePort { get; private set; }

        /// <summary>
        /// Only the two port values decide the scheme. With both defaults (80 and 80) it is "http".
        /// Setting SiteDirectorPort to 8443 while NonSecurePort stays 80 gives "https".
        /// </summary>
        public string Scheme => SiteDirectorPort == NoneSecurePort ? "http" : "https";

        private UrlSettings()
        {
            SiteDirectorPort = InitializeSiteDirectorPort();
            NoneSecurePort = InitializeNonSecurePort();
            SecurePort = InitializeSecurePort();
        }

        private static int InitializeSiteDirectorPort()
        {
            // A key that is present but empty or non-numeric is still passed to Convert.ToInt32,
            // which then throws instead of falling back to the default.
            return (ConfigurationSettings.AppSettings[SiteDirectorPortConfig] != null)
                ? Convert.ToInt32(ConfigurationSettings.AppSettings[SiteDirectorPortConfig])
                : DefaultSiteDirectorPortNumber;
        }

        private static int InitializeNonSecurePort()
        {
            return (ConfigurationSettings.AppSettings[NonSecurePortConfig] != null)
                ? Convert.ToInt32(ConfigurationSettings.AppSettings[NonSecurePortConfig])
                : DefaultNonSecurePortNumber;
        }

        private static int InitializeSecurePort()
        {
            return (ConfigurationSettings.AppSettings[SecurePortConfig] != null)
                ? Convert.ToInt32(ConfigurationSettings.AppSettings[SecurePortConfig])
                : DefaultSecurePortNumber;
        }
    }
}
