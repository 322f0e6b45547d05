/*
 * Process exit codes passed to Environment.Exit: zero for success, and negative values that tell a
 * general exception apart from each missing or valueless argument.
 */
namespace JALBERIO.Setup.SqlConfigHelper
{
    public static class ExitCodes
    {
        public const int SUCCESSFUL = 0;
        public const int OTHER_EXCEPTION = -1;
        public const int MISSING_CONNECTIONSTRING_PARAMETER = -2;
        public const int MISSING_CONNECTIONSTRING_PARAMETER_DATA = -3;
        public const int MISSING_LOGFILE_PARAMETER = -4;
        public const int MISSING_LOGFILE_PARAMETER_DATA = -5;
    }
}
