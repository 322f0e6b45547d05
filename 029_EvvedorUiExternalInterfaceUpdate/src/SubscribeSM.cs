namespace Evvedor.Ui.ExternalInterface.Updates.Models
{
    /// <summary>
    /// Subscription of a product to the update service; the property names are the JSON keys.
    /// </summary>
    public class SubscribeSM
    {
        public string baseProductName { get; set; }
        public string baseProductVersion { get; set; }
        public bool isInstaller { get; set; }
    }
}
