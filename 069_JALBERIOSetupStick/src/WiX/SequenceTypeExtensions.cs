/*
 * Chooses the setup sequence to run, first from the launch action and then again from a related
 * operation.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.WiX
{
    public static class SequenceTypeExtensions
    {
        /// <summary>
        /// Help wins over everything, then a resumed install; otherwise an installed bundle gives
        /// Present and a new one gives Standard.
        /// </summary>
        public static SequenceType ConvertToSequenceType(this LaunchAction launchAction, bool isInstalled,
            bool resumingInstall)
        {
            if (launchAction == LaunchAction.Help)
            {
                return SequenceType.Help;
            }

            if (resumingInstall)
            {
                return SequenceType.Resume;
            }

            return isInstalled ? SequenceType.Present : SequenceType.Standard;
        }

        /// <summary>
        /// Keeps Help and picks Resume just as the first method does. An installed bundle maps
        /// Downgrade to Downgrade, MajorUpgrade or MinorUpdate to Upgrade, and any other operation
        /// to Present. When nothing is installed the result is Standard whatever the operation; for
        /// example, installed, not resuming and MajorUpgrade gives Upgrade.
        /// </summary>
        public static SequenceType ConvertToSequenceType(this RelatedOperation relatedOperation,
            SequenceType currentSequenceType, bool isInstalled, bool resumingInstall)
        {
            if (currentSequenceType == SequenceType.Help)
            {
                return currentSequenceType;
            }

            if (resumingInstall)
            {
                return SequenceType.Resume;
            }

            if (isInstalled)
            {
                switch (relatedOperation)
                {
                    case RelatedOperation.Downgrade:
                        return SequenceType.Downgrade;
                    case RelatedOperation.MajorUpgrade:
                    case RelatedOperation.MinorUpdate:
                        return SequenceType.Upgrade;
                    default:
                        return SequenceType.Present;
                }
            }
            return SequenceType.Standard;
        }
    }
}
