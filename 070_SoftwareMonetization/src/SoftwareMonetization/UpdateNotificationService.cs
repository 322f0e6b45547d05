using SolreTra.Garvevex.DataAccess;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using Garvevex = SolreTra.Garvevex;

namespace SoftwareMonetization
{

    /// <summary>
    /// Talks to the local update service over HTTP and blocks on each call; callers get null or the
    /// raw response rather than an exception for an unsuccessful status.
    /// </summary>
    public static class UpdateNotificationService
    {
        //Static Client can be shared with instances after construct
        public static readonly HttpClient Client;

        //API Related Constants
        public const string BaseUrl = "http://localhost:9003/api/v1/";
        /// <summary>
        /// These paths are relative and combine with the client base address; the trailing slash on
        /// the base keeps the "api/v1/" segment.
        /// </summary>
        public const string SubscribeUrl = "Updates/Subscribe/";
        public const string UnsubscribeUrl = "Updates/Unsubscribe/";
        public const string UpdatesUrl = "Updates/";

        //HTTP Related Constants
        public const string RequestContentType = "application/json";

        //Default Constructor that creates and configures the shared API Client
        static UpdateNotificationService()
        {
            // One client is shared by every call so connections are reused rather than opened per
            // request.
            Client = new HttpClient()
            {
                BaseAddress = new Uri(BaseUrl)
            };
            // Asks the service for JSON, which every reader here deserializes.
            Client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue(RequestContentType));
        }

        /// <summary>
        /// This is the main function that will be executed and tie together all of the services, returning an Update if one is found.
        /// </summary>
        /// <param name="productName">The name of the software product that the Update is found for.</param>
        /// <param name="productVersion">The current version of the software product.</param>
        /// <returns>An update that is ready for marketing of the most recent version.</returns>
        public static Dictionary<string, string> GetProductUpdate(string productName, string productVersion)
        {
            //Step 0: Validate Input Params
            Version currentVersion;
            // The version must parse here because it is the starting point for picking newer
            // releases below.
            if (!Version.TryParse(productVersion, out currentVersion))
            {
                Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Error, $"Could not correctly parse the product version received. Product Version: {productVersion}", nameof(UpdateNotificationService), nameof(GetProductUpdate));
                return null;
            }

            //Step 1: Subscribe to Service
            var subscribeResponse = Subscribe(new Subscription
            {
                BaseProductName = productName,
                BaseProductVersion = productVersion,
                IsInstaller = false
            });

            //Verify that the Subscribe call was successful
            if (!subscribeResponse.IsSuccessStatusCode)
            {
                // The update query is skipped when the subscription is not accepted.
                Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Error, $"Did not receive a successful Subscribe response: {subscribeResponse}", nameof(UpdateNotificationService), nameof(GetProductUpdate));
                return null;
            }

            //Step 2: Get Updates from service
            var updateResponse = GetUpdateResponse(productName, productVersion);

            //Verify that there was a valid update response and that there are available updates
            if (updateResponse == null || updateResponse.isSchedulerFailed)
            {
                // A failed scheduler flag is treated as an error even when the HTTP call itself
                // succeeded.
                Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Error, "There was an error with the response returned from GetUpdateResponse. It failed one of the conditions.", nameof(UpdateNotificationService), nameof(GetProductUpdate));
                return null;
            }

            //Verify that there actually some available updates to check
            if (updateResponse.AvailableUpdates.Count == 0)
            {
                // A missing list in the JSON leaves AvailableUpdates null, and this count would
                // then throw.
                Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Info, "The API did not find any available updates for the product.", nameof(UpdateNotificationService), nameof(GetProductUpdate));
                return null;
            }

            //Step 3: Parse out the most up to date version from the updates
            var latestUpdate = GetLatestAvailableUpdate(updateResponse.AvailableUpdates, currentVersion);

            //Verify that a valid latest update was found
            if (latestUpdate == null)
            {
                // Also reached when every listed update is the same or older than the current
                // version, or none of their versions parse.
                Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Info, "No latest available product update was found by GetLatestAvailableUpdate.", nameof(UpdateNotificationService), nameof(GetProductUpdate));
                return null;
            }
            // Callers read these exact key names; dates and sizes are the raw numbers from the
            // service turned into text.
            Dictionary<string, string> updateMap = new Dictionary<string, string>();
            updateMap["baseProductName"] = productName;
            updateMap["baseProductVersion"] = productVersion;
            updateMap["baseProductDisplayName"] = updateResponse.BaseProductDisplayName;
            updateMap["releaseNoteUrl"] = latestUpdate.ReleaseNoteUrl;
            updateMap["marketingUrl"] = latestUpdate.MarketingUrl;
            updateMap["updateVersion"] = latestUpdate.UpdateVersion;
            updateMap["publishDate"] = latestUpdate.PublishDate.ToString();
            updateMap["downloadSize"] = latestUpdate.DownloadSize.ToString();
            return updateMap;
        }

        /// <summary>
        /// Gets a list of all current updates for a certain software product.
        /// </summary>
        /// <param name="productName">The NewName of the software product to check for updates.</param>
        /// <param name="productVersion">The current Version of the software product to check for updates.</param>
        /// <returns>An UpdateResponse object that is the Deserialized JSON of all updates for a certain product.</returns>
        public static UpdateResponse GetUpdateResponse(string productName, string productVersion)
        {
            //Synchronous since this is API is designed to be used synchronously
            HttpResponseMessage updateResult = Client.GetAsync(UpdateNotificationService.UpdatesUrl + productName + "/" + productVersion, HttpCompletionOption.ResponseContentRead).Result;

            //Get and Log JSON response
            string responseJSONUpdate = updateResult.Content.ReadAsStringAsync().Result;
            // The body is logged before the status check so failed responses are recorded too.
            Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Verbose, "JSON returned from SWM Notifications API Update call: " + responseJSONUpdate, nameof(UpdateNotificationService), nameof(GetUpdateResponse));
            Garvevex.DataAccess.Trace.WriteLine(TraceLevel.Verbose, "Response Status Code: " + updateResult.StatusCode, nameof(UpdateNotificationService), nameof(GetUpdateResponse));

            //Verify that the request was successful
            if (!updateResult.IsSuccessStatusCode)
            {
                // An unsuccessful status gives null, which GetProductUpdate treats as an error.
                return null;
            }

            //Deserialize JSON
            return JsonConvert.DeserializeObject<UpdateResponse>(responseJSONUpdate);
        }

        /// <summary>
        /// Parses out the most up to date version from a list of updates and the current version, if an update is found.
        /// </summary>
        /// <param name="availableUpdates">The list of AvailableUpdates to parse through.</param>
        /// <param name="currentVersion">The current Version of the software product.</param>
        public static AvailableUpdate GetLatestAvailableUpdate(List<AvailableUpdate> availableUpdates, Version currentVersion)
        {
            // Starts at the current version so only strictly newer releases can be chosen.
            Version curVersion = currentVersion;
            AvailableUpdate latest = null;

            foreach (var update in availableUpdates)
            {
                Version parsedUpdateVersion;
                // Updates whose version text does not parse are skipped silently.
                if (Version.TryParse(update.UpdateVersion, out parsedUpdateVersion))
                {
                    // Strict comparison means the first of two equal versions wins; for current
                    // 1.0 with 1.2, 1.5, 1.5 listed, the first 1.5 is returned.
                    if (parsedUpdateVersion > curVersion)
                    {
                        latest = update;
                        curVersion = parsedUpdateVersion;
                    }
                }
            }

            return latest;
        }

        /// <summary>
        /// Unsubscribes the product from any updates that it might receive.
        /// </summary>
        /// <param name="subscription">The Subscription object to use for Unsubscribing.</param>
        /// <returns>The HTTP Response of the Unsubscribe call.</returns>
        public static HttpResponseMessage Unsubscribe(Subscription subscription)
        {
            // Unsubscribe uses PUT while Subscribe uses POST.
            HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Put, UnsubscribeUrl);
            request.Content = new StringContent(JsonConvert.SerializeObject(subscription), Encoding.UTF8, RequestContentType);

            return Client.SendAsync(request).Result;
        }

        /// <summary>
        /// Subscribes a software product to any updates that the service might receive.
        /// </summary>
        /// <param name="subscription">The Subsription object to use for calling Subscribe.</param>
        /// <returns>The HTTP Response of the Subscribe call.</returns>
        public static HttpResponseMessage Subscribe(Subscription subscription)
        {
            HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Post, SubscribeUrl);
            request.Content = new StringContent(JsonConvert.SerializeObject(subscription), Encoding.UTF8, RequestContentType);

            return Client.SendAsync(request).Result;
        }

        //Extra Methods

        /// <summary>
        /// Gets all of the UpdateResponses available from the service.
        /// </summary>
        /// <returns>A List of UpdateResponse objects for every product that the service is aware of.</returns>
        public static List<UpdateResponse> GetAllUpdates()
        {
            //Synchronous since this is API is designed to be used synchronously
            HttpResponseMessage updateResult = Client.GetAsync(UpdatesUrl, HttpCompletionOption.ResponseContentRead).Result;

            //Verify that the request was successful
            if (!updateResult.IsSuccessStatusCode)
            {
                // Unlike GetUpdateResponse, this does not log the body or status.
                return null;
            }

            string responseUpdate = updateResult.Content.ReadAsStringAsync().Result;

            //Deserialize JSON
            return JsonConvert.DeserializeObject<List<UpdateResponse>>(responseUpdate);
        }
    }

    //Simple object to encapsulate the Subscription format defined by the API
    public class Subscription
    {
        public string BaseProductName { get; set; }
        public string BaseProductVersion { get; set; }
        public bool IsInstaller { get; set; }
    }

    //Simple object to encapsulate the UpdateResponse format defined by the API
    public class UpdateResponse
    {
        public string BaseProductName { get; set; }
        public string BaseProductVersion { get; set; }
        public string BaseProductDisplayName { get; set; }
        public List<AvailableUpdate> AvailableUpdates { get; set; }
        public bool isSchedulerFailed { get; set; }
        public string FailureError { get; set; }
    }

    //Simple object to encapsulate the AvailableUpdate format defined by the API
    public class AvailableUpdate
    {
        public string UpdateVersion { get; set; }
        public string ReleaseNoteUrl { get; set; }
        public string MarketingUrl { get; set; }
        public string DownloadUrl { get; set; }
        public long PublishDate { get; set; }
        public long DownloadSize { get; set; }
        public long ExpirationTime { get; set; }
    }
    
}
