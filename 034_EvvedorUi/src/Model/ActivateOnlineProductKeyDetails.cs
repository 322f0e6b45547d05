namespace Evvedor.Ui.Model
{
    using System.Collections.ObjectModel;
    using Evvedor.Common.Dto.Services.DataContracts;

    /// <summary>
    /// A product key of the online activation list with its preview result.
    /// </summary>
    public class ActivateOnlineProductKeyDetails
    {
        public string ProductKey { get; set; }

        public int ErrorCode { get; set; }

        public string ErrorMessage { get; set; }

        public string LicenseType { get; set; }

        public ObservableCollection<Feature> Features { get; set; }

        public bool IsBundleLicense { get; set; }
    }
}
