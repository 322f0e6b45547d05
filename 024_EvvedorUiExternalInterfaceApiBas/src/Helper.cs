using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace Evvedor.Ui.ExternalInterface.ApiBase
{
    public static class Helper
    {
        /// <summary>
        /// Serialize an object into Json string.
        /// </summary>
        /// <param name="obj">Object</param>
        /// <returns></returns>
        public static string ConvertObjectToJson(object obj)
        {
            try
            {
                // A null object yields null instead of the string "null", so CallApi sends no
                // request body at all.
                return obj != null ? JsonConvert.SerializeObject(obj) : null;
            }
            catch (Exception)
            {
                // A serialization failure gives an empty string, which is not null, so CallApi
                // still attaches it as an empty JSON body.
                return string.Empty;
            }
        }


        /// <summary>
        /// Deserialize the JSON string into a proper object.
        /// </summary>
        /// <param name="content">HTTP body (e.g. string, JSON).</param>
        /// <returns>Object representation of the JSON string.</returns>
        public static object DeserializeObject<T>(string content)
        {
            JsonSerializerSettings jsonSerializerSettings = new JsonSerializerSettings();
            // Nulls in the JSON leave the target's default values in place, and JSON members with
            // no matching property are skipped instead of throwing.
            jsonSerializerSettings.NullValueHandling = NullValueHandling.Ignore;
            jsonSerializerSettings.MissingMemberHandling = MissingMemberHandling.Ignore;
            return JsonConvert.DeserializeObject<T>(content, jsonSerializerSettings);
        }

        /// <summary>
        /// Returns if string value is Json or not
        /// </summary>
        /// <param name="value">Value need to be parsed</param>
        /// <returns>True or False based on validation of Json.</returns>
        public static bool IsValidJson(string value)
        {
            // Only a JSON object counts as valid here: arrays, scalars and null input all return
            // false.
            try
            {
                JObject.Parse(value);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
