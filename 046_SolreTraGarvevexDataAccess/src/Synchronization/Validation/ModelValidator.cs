/*
 * Matches a package display name against a CAF model code by prefix, returning false if either is
 * null or empty. The display name may hold several names separated by slashes, and a trailing run
 * of X characters is cut from each. When there are several names, a leading segment up to the
 * first hyphen of the first name is put in front of every name before testing whether the CAF code
 * starts with it.
 */
using System.Linq;
using System.Text.RegularExpressions;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    public class ModelValidator
    {
        private static readonly Regex Pattern = new Regex("X+$");

        public static bool IsDisplayNameAndCodeNumberMatch(string deviceModel, string cafModelName)
        {
            if (string.IsNullOrEmpty(deviceModel) || string.IsNullOrEmpty(cafModelName))
            {
                return false;
            }

            var modelNamePrefix = "";
            var displayNames = deviceModel.Split('/');

            // For AB-12XX/34 the candidates become AB-12 and AB-34, while a single name such as
            // AB-12XX is tested whole as AB-12.
            if (displayNames.Length > 1 && displayNames.First().Contains("-"))
            {
                var displayPortion = displayNames.First();
                modelNamePrefix = displayPortion.Substring(0, displayPortion.IndexOf('-') + 1);
                displayNames[0] = displayPortion.Substring(modelNamePrefix.Length);
            }

            foreach (var deviceDisplayName in displayNames)
            {
                var trimmedName = GetTrimmedDisplayName(deviceDisplayName);
                if (cafModelName.StartsWith(modelNamePrefix + trimmedName))
                {
                    return true;
                }
            }

            return false;
        }

        private static string GetTrimmedDisplayName(string deviceModel)
        {
            var match = Pattern.Match(deviceModel);
            if (match.Success)
            {
                return deviceModel.Substring(0, match.Index);
            }

            return deviceModel;
        }
    }
}
