/*
 * Holds the trace label and caches the application short name, which is read from app settings
 * with an empty default.
 */
namespace Evvedor.Common.Logging.Impl
{
    public static class LogEntryConstants
    {
        public const string Tracelog = "TRACE";

        private static string applicationShortName;

        public static string ApplicationShortName
        {
            get
            {
                // An empty setting is cached as well, because only null triggers a new read.
                return applicationShortName ??
                       (applicationShortName =
                           Configuration.AppSettings.GetStringValue("ApplicationShortName", string.Empty));
            }
        }
    }
}
