/*
 * Wraps a license manager proxy to answer license questions, and turns its replies into string
 * dictionaries keyed by fixed names. One proxy instance is created with the class and shared by
 * every method. IsLicensed gives a single yes/no answer, GetAllLicenses lists every license, and
 * GetFeatureLicenses asks only about features given as name#version strings. Exceptions from the
 * proxy are caught and traced. After that, IsLicensed returns false, GetAllLicenses returns
 * whatever it had gathered, and GetFeatureLicenses returns null.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Security;
using System;

namespace SolreTra.SoftwareMonetization
{
    public static class LicensingInformation
    {
        /// <summary>
        /// Created once when the class initializes, then reused by all three methods for every
        /// call.
        /// </summary>
        private static readonly Evvedor.Mlda.LicenseManagerProxy ManagerInstance = new Evvedor.Mlda.LicenseManagerProxy();

        //Constants
        private const char Delimiter = '#';
        /// <summary>
        /// These strings are the keys of each returned dictionary. Licensed is also the status text
        /// that each license's Status is compared against.
        /// </summary>
        private const string FeatureName = "FeatureName";
        private const string FeatureVersion = "FeatureVersion";
        private const string ExpirationDate = "ExpirationDate";
        private const string Licensed = "Licensed";
        private const string LicenseType = "LicenseType";
        /// <summary>
        /// Stored as the value of the Licensed entry, so callers read the strings "true" or "false"
        /// rather than a bool.
        /// </summary>
        private const string True = "true";
        private const string False = "false";


        /// <summary>
        /// Check to see if the software is licensed
        /// <returns>true- if licensed
        ///          false- if not licensed</returns>
        /// </summary>
        public static bool IsLicensed(string featureName, string featureVersion)
        {
            // Stays false when the proxy call throws, so a communication failure looks the same to
            // the caller as not being licensed.
            bool isLicensed = false;
            var request = new Evvedor.Common.Dto.Services.DataContracts.LicenseStatusRequest
            {
                FeatureName = featureName,
                FeatureVersion = featureVersion
            };

            try
            {
                var reply = ManagerInstance.IsLicensed(request);
                // Any status other than Licensed, whatever it is, counts as unlicensed.
                if (reply.LicenseStatus == Evvedor.Common.Dto.Services.DataContracts.LicensedStatus.Licensed)
                {
                    isLicensed = true;
                }
                else
                {
                    isLicensed = false;
                }
            }
            catch (Exception ex)
            {
                // Only the exception message is traced; the exception itself is swallowed.
                Trace.TraceError("There was an issue communicating with the Activation Manager: " + ex.Message);
            }

            return isLicensed;
        }

        /// <summary>
        /// Gets all licenses that is provided to product.
        /// </summary>
        public static List<Dictionary<string, string>> GetAllLicenses()
        {
            // Created before the try, so a failure partway through returns the dictionaries built
            // up to then, or an empty list if the proxy call itself threw.
            List<Dictionary<string, string>> licenses = new List<Dictionary<string, string>>();
            try
            {
                var licenseService = ManagerInstance.GetAllLicenses();
                foreach (var license in licenseService)
                {
                    Dictionary<string, string> eachLicense = new Dictionary<string, string>();
                    eachLicense.Add(FeatureName, license.FeatureName);
                    eachLicense.Add(FeatureVersion, license.FeatureVersion);
                    eachLicense.Add(ExpirationDate, license.Expires);
                    // The comparison is an exact, case-sensitive string match against "Licensed".
                    if (license.Status.Equals(Licensed))
                    {
                        eachLicense.Add(Licensed, True);
                    }
                    else
                    {
                        eachLicense.Add(Licensed, False);
                    }
                    licenses.Add(eachLicense);
                }
            }
            catch (Exception ex)
            {
                Trace.TraceError("There was an issue communicating with the Activation Manager: " + ex.Message);
            }

            return licenses;
        }

        /// <summary>
        /// Gets all licenses that is provided to product based on the feature names.
        /// </summary>
        public static List<Dictionary<string, string>> GetFeatureLicenses(List<string> features)
        {
            // Null is kept for failures, so callers can tell an error apart from an empty result.
            // A null features argument throws inside the try and also ends in null.
            List<Dictionary<string, string>> licenses = null;
            try
            {
                licenses = new List<Dictionary<string, string>>();
                List<Evvedor.Common.Dto.Services.DataContracts.Feature> featureList = new List<Evvedor.Common.Dto.Services.DataContracts.Feature>();

                foreach (var feature in features)
                {
                    // Each entry is a name followed by versions, separated by '#'. For example,
                    // "Editor#1.0#2.0" yields two requests, Editor/1.0 and Editor/2.0. An entry
                    // with no '#' yields no request.
                    var featureValue = feature.Split(Delimiter);

                    //start the 1 index because of delimiter
                    for (int i = 1; i < featureValue.Length; i++)
                    {
                        var featureNameVersion = new Evvedor.Common.Dto.Services.DataContracts.Feature();
                        featureNameVersion.Name = featureValue[0];
                        featureNameVersion.Version = featureValue[i];
                        featureList.Add(featureNameVersion);
                    }

                }

                // Checks the input list, not featureList, so entries with no '#' can still lead to
                // a call with an empty feature list. An empty input skips the call and returns an
                // empty list.
                if (features.Any())
                {
                    var featureInfo = new Evvedor.Common.Dto.Services.DataContracts.GetFeatureInfoRequest
                    {
                        Features = featureList
                    };


                    var licenseService = ManagerInstance.GetFeatureInfo(featureInfo);

                    foreach (var license in licenseService)
                    {
                        Dictionary<string, string> eachLicense = new Dictionary<string, string>();
                        eachLicense.Add(FeatureName, license.FeatureName);
                        eachLicense.Add(FeatureVersion, license.FeatureVersion);
                        // Unlike GetAllLicenses, the expiration here comes from ExpiredOn and a
                        // LicenseType entry is added.
                        eachLicense.Add(ExpirationDate, license.ExpiredOn);
                        eachLicense.Add(LicenseType, license.LicenseType);
                        if (license.Status.Equals(Licensed))
                        {
                            eachLicense.Add(Licensed, True);
                        }
                        else
                        {
                            eachLicense.Add(Licensed, False);
                        }

                        licenses.Add(eachLicense);
                    }
                }
            }
            catch (Exception ex)
            {
                // Drops any partial results, so the caller sees null rather than an incomplete
                // list.
                licenses = null;

                Trace.TraceError("There was an issue communicating with the Activation Manager: " + ex.Message);
            }

            return licenses;
        }

    }
}
