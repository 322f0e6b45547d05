namespace Evvedor.Ui.Model
{
    using System.Collections.Generic;
    using Evvedor.Common.Dto.Services.DataContracts;

    /// <summary>
    /// A licence to deactivate (or a base product to activate offline) and the outcome.
    /// </summary>
    public class DeactivateModel
    {
        public string ActivationId { get; set; }

        public string BaseProductName { get; set; }

        public string BaseProductVersion { get; set; }

        public List<Feature> Features { get; set; }

        public string Status { get; set; }

        public string Error { get; set; }
    }
}
