/*
 * Holds one online connection's settings as nullable strings, mapping each property to a lowercase
 * JSON key through Newtonsoft attributes, so serialized data uses names such as "apiurl" instead
 * of the C# property names.
 */
using Newtonsoft.Json;

namespace Evvedor.Service.Constants.Model
{
    public class OnlineConnectionOption
    {
        /// <summary>
        /// The empty constructor lets Newtonsoft.Json create an instance and then fill its
        /// properties from JSON.
        /// </summary>
        public OnlineConnectionOption() { }
        public OnlineConnectionOption( string? guid, string? environmentId, string? displayName, string? apiUrl, string? apiCredential, string? licensePortalUrl, string? timeStamp )
        {
            this.Guid = guid;
            this.EnvironmentId = environmentId;
            this.DisplayName = displayName;
            this.ApiUrl = apiUrl;
            this.ApiCredential = apiCredential;
            this.LicensePortalUrl = licensePortalUrl;
            this.TimeStamp = timeStamp;
        }

        [JsonProperty( PropertyName = "guid" )]
        public string? Guid { get; set; }

        [JsonProperty( PropertyName = "environmentid" )]
        public string? EnvironmentId { get; set; }

        [JsonProperty( PropertyName = "displayname" )]
        public string? DisplayName { get; set; }

        [JsonProperty( PropertyName = "apiurl" )]
        public string? ApiUrl { get; set; }

        [JsonProperty( PropertyName = "apicredential" )]
        public string? ApiCredential { get; set; }

        [JsonProperty( PropertyName = "licenseportalurl" )]
        public string? LicensePortalUrl { get; set; }

        /// <summary>
        /// TimeStamp is stored as plain text, and nothing here parses it as a date.
        /// </summary>
        [JsonProperty( PropertyName = "timestamp" )]
        public string? TimeStamp { get; set; }
    }
}
