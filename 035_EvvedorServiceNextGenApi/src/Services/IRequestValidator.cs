using Evvedor.Service.Constants.Model;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.NextGen.Api.Services
{
    /// <summary>
    /// Interface for request validators.
    /// </summary>
    public interface IRequestValidator
    {
        /// <summary>
        /// Validate the request that registers a feature.
        /// </summary>
        Task ValidateRegisterFeatureRequest(string clientId, string headerNs, FeatureRegisterRequest request);

        /// <summary>
        /// Validate the request that unregisters a feature.
        /// </summary>
        Task ValidateUnregisterFeatureRequest(string clientId, string headerNs, FeatureUnregisterRequest request);

        /// <summary>
        /// Validate the request that gets feature info.
        /// </summary>
        Task ValidateGetFeatureInfoRequest(string clientId, string headerNs, GetFeatureInfoRequest request);

        /// <summary>
        /// Validate the request for updating proxy details.
        /// </summary>
        Task ValidateUpdateProxyDetailsRequest(string clientId, string headerNs, ProxySettingDetails request);
    }
}
