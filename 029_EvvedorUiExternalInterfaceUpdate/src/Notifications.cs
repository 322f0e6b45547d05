using Newtonsoft.Json;

namespace Evvedor.Ui.ExternalInterface.Updates.Models
{
    /// <summary>
    /// A licence notification of the update service for a product: the action ("Activation" or
    /// "Deactivation") and the product key or activation id it applies to.
    /// </summary>
    public class Notifications
    {
        [JsonProperty(PropertyName = "action")]
        public string Action { get; set; }
        [JsonProperty(PropertyName = "activationId")]
        public string ActivationId { get; set; }
        [JsonProperty(PropertyName = "productKey")]
        public string ProductKey { get; set; }
    }
}
