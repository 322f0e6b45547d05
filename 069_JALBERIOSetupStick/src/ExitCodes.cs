/*
 * Integer exit codes the setup reports: zero for success, negative values for launch-condition or
 * general failure, and 1641 and 3010 for a restart that was initiated or is required.
 */
using System.Windows.Threading;
using System.Xml.Serialization;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.IIS;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick
{
    public static class ExitCodes
    {
        public const int LAUNCHCONDITION_FAILURE = -2;
        public const int GENERAL_FAILURE = -1;
        public const int SUCCESS = 0;
        public const int RESTART_INITIATED = 1641;
        public const int RESTART_REQUIRED = 3010;
    }
}
