/*
 * Client methods for the local product update service. Each one goes through Call, which
 * serializes the body to JSON, adds optional query parameters, sends the request through the
 * inherited CallApi, and deserializes the response content into the requested type. When the
 * response content is empty, the result is the type's default: null for lists and objects, false
 * for a bool. The void methods discard whatever comes back.
 */
using System.Collections.Generic;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Ui.Common;
using Evvedor.Ui.ExternalInterface.ApiBase;
using Evvedor.Ui.ExternalInterface.Updates.Models;
using RestSharp;

namespace Evvedor.Ui.ExternalInterface.Updates
{
    /// <summary>
    /// Client of the local product update service, on the paths of <see cref="CommonConstants"/>. A failed call
    /// throws the <see cref="ApiException"/> of <see cref="ApiBase.ApiBase"/>.
    /// </summary>
    public class ProductUpdateManager : ApiBase.ApiBase
    {
        public List<Product> GetAllProductUpdates()
        {
            return Call<List<Product>>(CommonConstants.GetAllApiPath, Method.GET, null);
        }

        public void SubscribeSM(SubscribeSM request)
        {
            Call<object>(CommonConstants.SubscribeSM, Method.POST, request);
        }

        public ProxySettingResponse GetProxyDetails()
        {
            return Call<ProxySettingResponse>(CommonConstants.ProxyApiPath, Method.GET, null);
        }

        public void SetProxyDetails(ProxySettingRequest request)
        {
            Call<object>(CommonConstants.ProxyApiPath, Method.PUT, request);
        }

        public void SaveConnections(SaveConnectionOptionsRequest request)
        {
            Call<object>(CommonConstants.ConnectionOptionsApiPath, Method.PUT, request);
        }

        /// <summary>Asks the service to fetch the product updates from the portal now.</summary>
        public void GetProductUpdatesOnline(ProxyCredentials proxyCredentials)
        {
            Call<object>(CommonConstants.GetProductUpdatesOnlineApiPath, Method.POST, proxyCredentials);
        }

        /// <summary>The products with licence notifications for this system.</summary>
        public List<Product> GetProductNotificationOnline(ProxyCredentials proxyCredentials, string systemId)
        {
            // This uses the same path and body as GetProductUpdatesOnline. It differs only by the
            // systemId query parameter and by reading the product list the service returns.
            return Call<List<Product>>(CommonConstants.GetProductUpdatesOnlineApiPath, Method.POST, proxyCredentials,
                new Dictionary<string, string> { { "systemId", systemId } });
        }

        /// <summary>The current download link of a product version, fetched through the given proxy.</summary>
        public UpdateActiveUrl GetActiveUrl(string baseProductName, string baseProductVersion, ProxyCredentials proxyCredentials)
        {
            // The product name and version travel as query parameters, while the proxy credentials
            // form the JSON body.
            return Call<UpdateActiveUrl>(CommonConstants.GetActiveUrlApiPath, Method.POST, proxyCredentials,
                new Dictionary<string, string> { { "baseProductName", baseProductName }, { "baseProductVersion", baseProductVersion } });
        }

        public List<Product> GetSchedulerFailedProducts()
        {
            return Call<List<Product>>(CommonConstants.SchedulerFailedOroductsApiPath, Method.GET, null);
        }

        public bool CheckSchedulerStatus()
        {
            // An empty response gives false here, because Call returns default(bool).
            return Call<bool>(CommonConstants.IsSchedulerFailedApiPath, Method.GET, null);
        }

        private T Call<T>(string path, Method method, object body, Dictionary<string, string> query = null)
        {
            var none = new Dictionary<string, string>();
            // When no query is given, the same empty dictionary fills every dictionary argument.
            // An empty file collection and a null last argument are passed as well.
            var response = CallApi(path, method, query ?? none, Helper.ConvertObjectToJson(body), none, none,
                new Dictionary<string, FileParameter>(), null);
            // The response content is tested before deserializing, so an empty reply never reaches
            // the deserializer. For example, a PUT with no reply returns null.
            return string.IsNullOrEmpty(response.Content) ? default(T) : (T)Helper.DeserializeObject<T>(response.Content);
        }
    }
}
