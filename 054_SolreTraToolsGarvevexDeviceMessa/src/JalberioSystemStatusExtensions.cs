/*
 * Maps a raw enum member decoded from an object's status property onto JalberioSystemStatus. Many
 * detailed codes collapse into a few grouped statuses, other codes from 0 through 44 pass through
 * unchanged, and anything larger becomes Unknown.
 */
namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;
    using global::System.Collections.Generic;

    using SolreTra.Tools.Garvevex.DataTypes;

    /// <summary>
    /// Provide extensions for working with the <see cref="JalberioSystemStatus"/> enum.
    /// </summary>
    public static class JalberioSystemStatusExtensions
    {
        /// <summary>
        /// Convert a raw enum member extracted from a Garvevex object into a JalberioSystemStatus
        /// </summary>
        /// <param name="member">A member auto-decoded out of the object's JalberioSystemStatus property</param>
        /// <returns>The style of JalberioSystemStatus indicated.</returns>
        public static JalberioSystemStatus ToJalberioSystemStatus(this EnumMember member)
        {
            // Each case compares the raw number with the numeric value of a JalberioSystemStatus
            // member, so the enum's values must match the codes the device reports. Listed codes
            // are matched before the default range check, so they are regrouped even when their
            // value is 44 or less.
            switch (member.Member)
            {
                // Link errors, loading states, download failures, kit mismatch and early-bind
                // failure all report as DownloadInProgress.
                case (uint) JalberioSystemStatus.DefaultConfigLinkError:
                case (uint) JalberioSystemStatus.DefaultProgLinkError:
                case (uint) JalberioSystemStatus.FixedConfigLinkError:
                case (uint) JalberioSystemStatus.FixedProgLinkError:
                case (uint) JalberioSystemStatus.FixedUserLinkError:
                case (uint) JalberioSystemStatus.DefaultConfigLoading:
                case (uint) JalberioSystemStatus.DownloadConfigErrors:
                case (uint) JalberioSystemStatus.DownloadCommFailure:
                case (uint) JalberioSystemStatus.DownloadOutOfFlash:
                case (uint) JalberioSystemStatus.FixedConfigLoading:
                case (uint) JalberioSystemStatus.FixedProgLoading:
                case (uint) JalberioSystemStatus.FixedUserLoading:
                case (uint) JalberioSystemStatus.LibraryKitMismatch:
                case (uint) JalberioSystemStatus.UnableToEarlyBind:
                    return JalberioSystemStatus.DownloadInProgress;
                // Upload failures and upload permission codes all report as UploadInProgress.
                case (uint) JalberioSystemStatus.UploadCommFailure:
                case (uint) JalberioSystemStatus.UploadDevNotResponding:
                case (uint) JalberioSystemStatus.UploadFileCorrupt:
                case (uint) JalberioSystemStatus.UploadConfigPerm:
                case (uint) JalberioSystemStatus.UploadUserPerm:
                    return JalberioSystemStatus.UploadInProgress;
                // A required download and a factory-default reset both report as ResetNeeded.
                case (uint) JalberioSystemStatus.DownloadRequired:
                case (uint) JalberioSystemStatus.SetFactoryDefault:
                    return JalberioSystemStatus.ResetNeeded;
                // Backing up, deleting flash, no compatible kit and an unsupported operation all
                // report as OperationInProgress.
                case (uint) JalberioSystemStatus.BackingUp:
                case (uint) JalberioSystemStatus.DeletingFlash:
                case (uint) JalberioSystemStatus.NoCompatibleKit:
                case (uint) JalberioSystemStatus.OpNotSupported:
                    return JalberioSystemStatus.OperationInProgress;
                case (uint) JalberioSystemStatus.OpFailed:
                    return JalberioSystemStatus.OperationFailed;
                // Every certificate problem collapses into the single CertificateError status.
                case (uint) JalberioSystemStatus.NoCerts:
                case (uint) JalberioSystemStatus.InvalidCert:
                case (uint) JalberioSystemStatus.ExpiredCert:
                case (uint) JalberioSystemStatus.UntrustedCert:
                case (uint) JalberioSystemStatus.CertNotYetValid:
                case (uint) JalberioSystemStatus.KickoutCertNotPresent:
                case (uint) JalberioSystemStatus.CertChainNotRecognized:
                case (uint) JalberioSystemStatus.ChainAlgorithmWrong:
                    return JalberioSystemStatus.CertificateError;
                default:
                    // Any other raw value from 0 through 44 is cast directly, so a raw 7 becomes
                    // the member with value 7, or an unnamed enum value if none has it. A raw 45
                    // or higher becomes Unknown.
                    return member.Member <= 44 ? (JalberioSystemStatus) member.Member : JalberioSystemStatus.Unknown;
            }
        }
    }
}
