/*
 * Holds a license string with its Aid, Hash and activation and deactivation dates, all as strings.
 */
namespace Evvedor.Service.RmsLicenseManager.Helpers
{
    public class LicenseAttribute
    {
        public string LicenseString { get; set; }
        public string Aid { get; set; }
        public string Hash { get; set; }
        public string ActivationDate { get; set; }
        public string DeactivationDate { get; set; }
    }
}
