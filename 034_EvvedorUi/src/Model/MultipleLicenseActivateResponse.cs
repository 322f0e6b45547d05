namespace Evvedor.Ui.Model
{
    using System.Collections.Generic;

    /// <summary>
    /// The outcome of one licence of an activation run.
    /// </summary>
    public class MultipleLicenseActivateResponse
    {
        public string FeatureName { get; set; }

        public string FeatureVersion { get; set; }

        public string ProductKey { get; set; }

        public string DialogContent { get; set; }

        public bool IsStackable { get; set; }

        public bool IsBackgroundLicense { get; set; }

        public bool IsOnlineActivation { get; set; }
    }

    /// <summary>
    /// The licences an activation run activated and those it could not.
    /// </summary>
    public class MultipleLicenseActivationState
    {
        public List<MultipleLicenseActivateResponse> successActivateResponse { get; set; } = new List<MultipleLicenseActivateResponse>();

        public List<MultipleLicenseActivateResponse> unSuccessActivateResponse { get; set; } = new List<MultipleLicenseActivateResponse>();
    }
}
