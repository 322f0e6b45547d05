/*
 * Plain data holder for a feature's deactivation: feature, activation, revocation ticket and
 * confirmation status.
 */
namespace Evvedor.Service.LicenseStore.Impl
{
    public class FeatureDeactivation
    {
        public string FeatureId { get; set; }

        public string ActivationId { get; set; }

        public string EMSRId { get; set; }

        public string RevocationTicket { get; set; }

        public string RevokeConfirmationStatus { get; set; }
    }
}
