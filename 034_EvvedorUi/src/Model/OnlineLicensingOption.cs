namespace Evvedor.Ui.Model
{
    /// <summary>
    /// An online licensing connection option of the settings dialog.
    /// </summary>
    public class OnlineLicensingOption
    {
        public string Guid { get; set; }

        public string DisplayName { get; set; }

        public bool IsCurrent { get; set; }

        public bool IsStandard { get; set; }

        public bool IsDefault { get; set; }

        public string LicPortalUrl { get; set; }

        public byte[] ConnectionData { get; set; }
    }
}
