/*
 * Answers license questions for registered features by joining what the Sentinel RMS runtime
 * reports with the feature records held through IDataAccess and the license lines kept in the
 * lservrc file under the configured database path. InitializeRms and CleanupRmsResource share a
 * static counter and lock, so RMS is set up once and torn down only when the count returns to
 * zero. InitializeRms is also where RMS is pointed at the lservrc file. Reads go from
 * GetVLSLicenseInfo and GetVLSFeatureInfo into GetFeaturesFromRms, which matches each RMS entry to
 * a stored line by hash, attaches activation id and vendor-info fields, and probes IsLicenseActive
 * to flag tampering. GetAllLicenses and GetFeatureInfo merge that list with stored features,
 * RegisterFeature checks an optional grace license before writing a feature record, and store
 * access is opened and closed around each public call.
 */
using Microsoft.Extensions.Logging;
using Newtonsoft.Json;
using SentinelRMSCore;
using SentinelRMSCore.Constants;
using SentinelRMSCore.RMSException;
using SentinelRMSCore.Structs;
using SentinelRMSDecode;
using SentinelRMSDecode.RMSException;
using SentinelRMSDecode.Structs;
using SentinelRMSInit;
using SentinelRMSInit.RMSException;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.Constants.Properties;
using Evvedor.Service.ExternalInterface.License.SwmApi.Model;
using Evvedor.Service.LicenseStore;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Constants;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.NextGen.RmsLicenseManager.Models;
using Evvedor.Service.RmsLicenseManager.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Evvedor.Service.RmsLicenseManager
{
    public partial class RmsLib
    {
        /// <summary>
        /// Counts InitializeRms calls across all instances. The first call does the real RMS setup,
        /// and the CleanupRmsResource call that brings the count back to zero does the teardown.
        /// Example: two InitializeRms calls take it from 0 to 1 (full setup) and then from 1 to 2.
        /// The first cleanup drops it to 1 and returns. The second drops it to 0 and runs
        /// VLScleanup.
        /// </summary>
        private static int RmsInstanceCounter = 0;
        /// <summary>
        /// Set true after VLSinitialize succeeds and set false again once VLScleanup has run.
        /// CleanupRmsResource skips VLScleanup while this is false.
        /// </summary>
        private static bool RmsInitialized = false;
        /// <summary>
        /// Full path of the lservrc file. InitializeRms hands it to RMS as the license file, and
        /// ReadLicenseFile reads it line by line as the stored license strings.
        /// </summary>
        private string DbPath;
        /// <summary>
        /// Shared by all instances; it serializes the slow paths of InitializeRms and
        /// CleanupRmsResource, where the counter is checked a second time before RMS is set up or
        /// cleaned up.
        /// </summary>
        private static readonly object LockObject = new object();

        private readonly IDataAccess _dataAccess;
        private readonly ILogger<RmsLib> _logWriter;
        private readonly ApplicationSettings _appSettings;
        private readonly RMSDKCore _rmsCore;
        /// <summary>
        /// When true, IsLicenseActive waits one second after a successful request and then clears
        /// it. The constructor starts it false.
        /// </summary>
        bool _isInstallingLicense = false;
        /// <summary>
        /// GetFeatureInfo uses this to build the single entry for a stackable feature from its
        /// compatible packs and all RMS licenses of the same name and version.
        /// </summary>
        private readonly IGetCompatibleFeatureInfo _compatibleFeatureInfo;

        private static void IncreaseRmsInstanceCounter()
        {
            RmsInstanceCounter++;
        }
        /// <summary>
        /// Stops at zero, so extra cleanup calls cannot drive the shared count below zero.
        /// </summary>
        private static void DecreaseRmsInstanceCounter()
        {
            if (RmsInstanceCounter == 0)
                return;
            RmsInstanceCounter--;
        }
        private static void SetRmsInitState(bool initialized)
        {
            RmsInitialized = initialized;
        }

        /// <summary>
        /// Prepares the instance but does not start RMS; InitializeRms must run before RMS queries.
        /// A null logger factory leaves _logWriter null. Each new instance adds its own handler to
        /// the process-wide unhandled-exception event.
        /// </summary>
        public RmsLib(IDataAccess dataAccess, ApplicationSettings appSettings, ILoggerFactory loggerFactor)
        {
            _logWriter = loggerFactor?.CreateLogger<RmsLib>();
            _rmsCore = new RMSDKCore();
            _dataAccess = dataAccess;
            _appSettings = appSettings;
            // Example: a DataBaseFilePath of D:\Store gives D:\Store\Svc\lservrc on Windows.
            DbPath = System.IO.Path.Combine(_appSettings.DataBaseFilePath, "Svc", "lservrc");

            _isInstallingLicense = false;
            _compatibleFeatureInfo = new GetCompatibleFeatureInfo();
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
        }

        private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // Casts ExceptionObject to Exception, logs its message and then raises it again
            // wrapped in UnexpectedTechnicalException.
            Logger.Error(_logWriter, "CurrentDomain_UnhandledException", Resource.CLC_UNEXPECTED_ERROR, ((Exception)e.ExceptionObject).Message);
            throw new UnexpectedTechnicalException((Exception)e.ExceptionObject);
        }

        /// <summary>
        /// Builds the license list shown for every stored feature. Stored features and RMS licenses
        /// are each split into stackable and non-stackable groups. Stackable grace licenses are
        /// listed first. Stackable entries that are not available are moved into the non-stackable
        /// groups. The non-stackable features are then matched against RMS in four passes. Items
        /// therefore appear in the order of these passes.
        /// </summary>
        public IEnumerable<LicenseListItem> GetAllLicenses()
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetAllLicenses", true);
            List<LicenseListItem> lstLicenses = new List<LicenseListItem>();
            try
            {
                _dataAccess.OpenDb();
                // Empty name and version make GetFeaturesFromRms enumerate every RMS feature.
                // onlyLatestStackable drops a starter or acceptable pack that an expansion pack
                // has superseded (see GetStackableLicenseInformation).
                var rmsFeaturesWithoutStackable = GetFeaturesFromRms("", "", onlyLatestStackable: true);
                var featureStore = _dataAccess.GetAllFeatures();

                // The stored feature list and the RMS list are each split by stackability, so that
                // stackable packs can be reconciled separately from ordinary features.
                var storedStackableFeatures = LicenseHelper.GetStackableFeatures(featureStore);
                var rmsStackableFeatures = LicenseHelper.GetStackableLicenses(rmsFeaturesWithoutStackable);

                // If there are 2 starter packs where there is another starter pack which upgrades the starter pack then list only upgraded one.
                storedStackableFeatures = LicenseHelper.ExcludeAcceptablePack(storedStackableFeatures, rmsStackableFeatures);
                rmsStackableFeatures = LicenseHelper.ExcludeAcceptablePack(rmsStackableFeatures);

                // ToList is needed because the lists are extended just below with the unavailable
                // stackable entries.
                var historyFeatures = LicenseHelper.GetNonStackableFeatures(featureStore).ToList();
                rmsFeaturesWithoutStackable = LicenseHelper.GetNonStackableLicenses(rmsFeaturesWithoutStackable).ToList();

                var stackableGraceLicenses = LicenseHelper.GetGraceLicenses(storedStackableFeatures, rmsStackableFeatures);
                lstLicenses.AddRange(stackableGraceLicenses);
                // Unavailable stackable grace features and RMS licenses are not dropped. They are
                // appended to the non-stackable lists, so the four passes below list them.
                var notAvailableStackableGraceFeature = LicenseHelper.GetNotAvailableGraceFeatures(storedStackableFeatures).ToList();
                var notAvailableStackableRmsLicense = LicenseHelper.GetNotAvailableGraceRmsLicenses(rmsStackableFeatures).ToList();
                historyFeatures.AddRange(notAvailableStackableGraceFeature);
                rmsFeaturesWithoutStackable.AddRange(notAvailableStackableRmsLicense);

                // Each stored feature is paired with the RMS licenses of the same name and
                // version. A null rmsFeature marks a pair with no RMS license, and the item is
                // then built from the stored record alone. This first pass takes features without
                // license history that have no RMS license.
                var licenseListItems = LicenseHelper.DoesNotHaveLicenseHistory(historyFeatures)
                    .SelectMany(feature => LicenseHelper.HasFeatureNameAndVersion(rmsFeaturesWithoutStackable, feature.Name, feature.Version), (feature, rmsFeature) => new { feature, rmsFeature })
                    .Where(e => (e.rmsFeature == null))
                    .Select(e => LicenseHelper.CreateLicenseListItem(e.feature));
                lstLicenses.AddRange(licenseListItems);

                // Second pass: features without license history that do have a matching RMS
                // license. Their item is built from both the stored record and the RMS data.
                var rmsLicenseListItem = LicenseHelper.DoesNotHaveLicenseHistory(historyFeatures)
                    .SelectMany(feature => LicenseHelper.HasFeatureNameAndVersion(rmsFeaturesWithoutStackable, feature.Name, feature.Version), (feature, rmsFeature) => new { feature, rmsFeature })
                    .Where(e => (e.rmsFeature != null))
                    .Select(e => LicenseHelper.CreateLicenseListItem(e.feature, e.rmsFeature));
                lstLicenses.AddRange(rmsLicenseListItem);

                // Third pass: features with license history but no RMS license, built from the
                // stored record only.
                var graceStackableLicenseListItem = LicenseHelper.HaveLicenseHistory(historyFeatures)
                    .SelectMany(feature => LicenseHelper.HasFeatureNameAndVersion(rmsFeaturesWithoutStackable, feature.Name, feature.Version), (feature, rmsFeature) => new { feature, rmsFeature })
                    .Where(e => (e.rmsFeature == null))
                    .Select(e => LicenseHelper.CreateLicenseListItem(e.feature));
                lstLicenses.AddRange(graceStackableLicenseListItem);

                // Fourth pass: features with license history and a matching RMS license.
                var stackableRmsLicenseListItem = LicenseHelper.HaveLicenseHistory(historyFeatures)
                    .SelectMany(feature => LicenseHelper.HasFeatureNameAndVersion(rmsFeaturesWithoutStackable, feature.Name, feature.Version), (feature, rmsFeature) => new { feature, rmsFeature })
                    .Where(e => (e.rmsFeature != null))
                    .Select(e => LicenseHelper.CreateLicenseListItem(e.feature, e.rmsFeature));

                lstLicenses.AddRange(stackableRmsLicenseListItem);
            }
            finally
            {
                // The null-conditional call means a missing store raises only the exception from
                // OpenDb, not a second one here.
                _dataAccess?.CloseDb();
            }
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetAllLicenses", false);
            return lstLicenses;
        }

        /// <summary>
        /// Returns one FeatureInfo per requested feature, in request order. A feature that RMS does
        /// not report gets a Failed entry instead of being left out. Exceptions are logged as fatal
        /// and rethrown after the store is closed.
        /// </summary>
        public IEnumerable<FeatureInfo> GetFeatureInfo(GetFeatureInfoRequest request)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeatureInfo", true);
            List<FeatureInfo> lstFeatureInfo = new();
            try
            {
                _dataAccess.OpenDb();
                // This overload queries RMS by name only for the requested non-stackable features.
                // Stackable licenses are collected for every feature, with only the latest packs
                // kept.
                var rmsFeatures = GetFeaturesFromRms(request.Features, true);
                Logger.Info(_logWriter, "RMSLicenseManager.GetFeatureInfo", string.Join("\n", rmsFeatures.Select(x => $"Name: {x.LicenseInfo.feature_name}, Version: {x.LicenseInfo.version}, ExpiryDate: {x.ExpirationDate}, Status: {x.LicenseInfo.lic_type}")));
                var featureStore = _dataAccess.GetAllFeatures();
                // Superseded acceptable packs are removed before matching, so they cannot be
                // chosen as the current license below.
                rmsFeatures = LicenseHelper.ExcludeAcceptablePack(rmsFeatures);

                foreach (var feature in request.Features)
                {
                    var maxCount = 0;
                    // When several RMS licenses share the name and version, the one with the
                    // latest ExpirationDate is taken.
                    LicenseInformation rmsFeature = rmsFeatures.OrderByDescending(x => x.ExpirationDate).FirstOrDefault(f => f.FeatureName.Equals(feature.Name) && f.FeatureVersion.Equals(feature.Version));
                    var isStackableLicense = LicenseHelper.IsFeatureStackable(featureStore, feature);
                    var ConnectedCount = LicenseHelper.GetFeatureConnectedCount(featureStore, feature);
                    // The grace record's max count wins. A result of 0 (the int default) falls
                    // back to the feature's ordinary max count.
                    maxCount = LicenseHelper.GetGraceFeatureMaxCount(featureStore, feature);
                    if (maxCount == default)
                    {
                        maxCount = LicenseHelper.GetFeatureMaxCount(featureStore, feature);
                    }
                    // Without an RMS license the entry keeps the stored counts but has empty type
                    // and expiry and the Failed status.
                    if (rmsFeature == null)
                    {
                        Logger.Info(_logWriter, "RMSLicenseManager.GetFeatureInfo", $"rmsFeature is null against {feature.Name}-{feature.Version}");
                        lstFeatureInfo.Add(new FeatureInfo()
                        {
                            FeatureName = feature.Name,
                            FeatureVersion = feature.Version,
                            LicenseType = string.Empty,
                            ExpiredOn = string.Empty,
                            Status = LicenseStatus.Failed.ToString(),
                            MaxCount = maxCount,
                            IsStackableLicense = isStackableLicense,
                            ConnectedCount = ConnectedCount
                        });
                        continue;
                    }

                    // Stackable features are summarised by the helper over every matching RMS
                    // license, not only the latest one.
                    if (isStackableLicense)
                    {
                        lstFeatureInfo.Add(_compatibleFeatureInfo.GetCompatibleFeatureInformation(rmsFeature.CompatiblePacks, rmsFeatures.Where(f => f.FeatureName.Equals(feature.Name) && f.FeatureVersion.Equals(feature.Version)), maxCount, isStackableLicense, ConnectedCount));
                        continue;
                    }

                    // Status order: a tampered flag gives Invalid. Otherwise "Never" or an expiry
                    // not yet passed gives Licensed, and anything else gives Expired. Example: an
                    // ExpiresString that is a date with ExpirationDate one day before UtcNow gives
                    // Expired. MaxCount and ConnectedCount here come straight from the first
                    // stored record with this name and version, or 0 if there is none.
                    lstFeatureInfo.Add(new FeatureInfo()
                    {
                        FeatureName = feature.Name,
                        FeatureVersion = feature.Version,
                        ExpiredOn = rmsFeature.ExpiresString,
                        LicenseType = rmsFeature.LicenseModelType,
                        Status = rmsFeature.IsFeatureTimeTampered
                                                        ? "Invalid"
                                                        : (rmsFeature.ExpiresString == "Never" || rmsFeature.ExpirationDate >= DateTime.UtcNow)
                                                            ? "Licensed"
                                                            : "Expired",
                        MaxCount = featureStore.FirstOrDefault(f => f.Name.Equals(feature.Name) && f.Version.Equals(feature.Version))?.MaxCount ?? 0,
                        ConnectedCount = featureStore.FirstOrDefault(f => f.Name.Equals(feature.Name) && f.Version.Equals(feature.Version))?.ConnectedCount ?? 0
                    });
                }
                return lstFeatureInfo;
            }
            catch (Exception ex)
            {
                // The exception is logged and rethrown unchanged; the finally block still closes
                // the store and writes the exit log.
                Logger.Fatal(_logWriter, "RMSLicenseManager.GetFeatureInfo", ex.Message);
                throw;
            }
            finally
            {
                _dataAccess.CloseDb();
                Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeatureInfo", false);
            }
        }

        /// <summary>
        /// Registers a feature and returns the new record id. With a grace license, the license is
        /// decoded and must carry "grace" in its vendor info. If it is already in the lservrc file,
        /// its string is blanked, and its compatible packs decide stackability. Without one,
        /// stackability comes from MaxCount. Before the insert, the existing licenses are scanned
        /// to share base-product details between the request and existing legacy records.
        /// </summary>
        public FeatureRegisterResponse RegisterFeature(FeatureRegisterRequest request)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.RegisterFeature", true);
            Licenses requestGraceLicense = new();
            bool isBase = false;
            bool isStackableLicense = false;
            if (!string.IsNullOrEmpty(request.GraceLicense))
            {
                try
                {
                    _dataAccess.OpenDb();
                    // Accepts either a JSON Licenses document or a raw license string.
                    // requestGraceLicense is filled in either way, and the decoded fields come
                    // back in readLicense.
                    CodeT readLicense = GetLicensesFromRequest(request.GraceLicense, ref requestGraceLicense, true);
                    string licenseString = requestGraceLicense.License.LicenseString;
                    // Hash of the incoming license string, compared below with the hashes of the
                    // lines already in the lservrc file.
                    var newHash = ReadLicenseHash(ref licenseString);

                    if (!readLicense.vendor_info.Contains("grace"))
                    {
                        Logger.Error(_logWriter, "RMSLicenseManager.RegisterFeature", Resource.CLC_REGISTER_FEATURE_INVALID_GRACE_LICENSE);
                        throw new RegisterFeatureException(Resource.CLC_REGISTER_FEATURE_INVALID_GRACE_LICENSE);
                    }

                    // If the same license is already stored, the string is blanked. The new
                    // feature record then gets an empty grace license and GraceStatus 0.
                    var licenses = ReadLicenseFile();
                    if (licenses != null && licenses.Any() && licenses.Any(la => la.Hash.Equals(newHash)))
                        requestGraceLicense.License.LicenseString = string.Empty;

                    // Stackable when the vendor info of the decoded license yields compatible
                    // packs.
                    isStackableLicense = LicenseHelper.GetCompatiblePacks(GetVendorInfo(readLicense.vendor_info)) != null;

                    // A blanked license whose activation id appears on no stored line is logged as
                    // tampered. Registration still continues.
                    if (licenses != null && string.IsNullOrEmpty(requestGraceLicense.License.LicenseString) && !licenses.Any(la => la.Aid.Equals(requestGraceLicense.License.ActivationId)))
                        Logger.Warning(_logWriter, "RMSLicenseManager.RegisterFeature", Resource.CLC_TAMPERED_LICENSE, requestGraceLicense.License.ActivationId);
                }
                catch (RMSLicenseDecodeException rmsDecodeException)
                {
                    // Decode and core failures both reach callers as the generic RMS message. The
                    // RMS error text goes only to the log.
                    Logger.Error(_logWriter, "RMSLicenseManager.RegisterFeature", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsDecodeException.getErrorMessage()));
                    throw new RegisterFeatureException(Resource.LOG_RMS_ERROR_GENERIC);
                }
                catch (RMSLicenseCoreException rmsCoreException)
                {
                    Logger.Error(_logWriter, "RMSLicenseManager.RegisterFeature", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                    throw new RegisterFeatureException(Resource.LOG_RMS_ERROR_GENERIC);
                }
                catch
                {
                    Logger.Error(_logWriter, "RMSLicenseManager.RegisterFeature", Resource.CLC_REGISTER_FEATURE_BAD_GRACE_LICENSE);
                    throw new RegisterFeatureException(Resource.CLC_REGISTER_FEATURE_BAD_GRACE_LICENSE);
                }
                finally
                {
                    _dataAccess.CloseDb();
                }
            }
            else
            {
                // Without a grace license, a positive MaxCount alone marks the feature as
                // stackable.
                requestGraceLicense.License = new License { LicenseString = string.Empty };
                isStackableLicense = request.MaxCount > 0;
            }
            try
            {
                // GetAllLicenses opens and closes the store itself. That is why the store is
                // closed at this point, and why the legacy update below opens it again.
                foreach (var license in GetAllLicenses())
                {
                    // A request that names a base product triggers an update of legacy records:
                    // existing items for the same feature and product that have no base product
                    // are reclassified under the requested base product.
                    if (request.FeatureName == license.FeatureName && !string.IsNullOrWhiteSpace(request.BaseProductName))
                    {
                        request.BaseProductDisplayName = (string.IsNullOrWhiteSpace(request.BaseProductDisplayName)) ? request.ProductDisplayName : request.BaseProductDisplayName;
                        //At this stage we probably have a ELD, if it is a RMS Legacy license in need of a classification update, we do an update
                        var legacyLicList = GetAllLicenses().Where(lic => lic.FeatureName == license.FeatureName && lic.ProductName == license.ProductName && string.IsNullOrEmpty(lic.BaseProductName)).ToList();
                        if (legacyLicList.Count > 0)
                        {
                            // isBase is true only when the first legacy item's base product is
                            // null, not merely empty.
                            isBase = legacyLicList[0].BaseProductName == null;
                            _dataAccess.OpenDb();
                            _dataAccess.UpdateLegacyFeature(
                                license.FeatureName, license.FeatureVersion, license.ProductName, request.BaseProductName, request.BaseProductDisplayName, isBase);
                            _dataAccess.CloseDb();
                        }
                    }
                    //If we have an ELD, we inherit the "parent" info
                    else if (request.FeatureName == license.FeatureName)
                    {
                        request.BaseProductName = !String.IsNullOrWhiteSpace(license.BaseProductName) ? license.BaseProductName : request.BaseProductName;
                        request.BaseProductDisplayName = !String.IsNullOrWhiteSpace(license.BaseProductDisplayName) ? license.BaseProductDisplayName : request.BaseProductDisplayName;
                    }
                }
                // The store is opened again for the insert, because GetAllLicenses closed it. The
                // product version is passed as empty.
                _dataAccess.OpenDb();
                var value = InstallFeatureOnXmlStore(
                    request.FeatureName,
                    request.FeatureVersion,
                    requestGraceLicense.License.LicenseString,
                    request.ProductDisplayName,
                    string.Empty,
                    request.IsInstaller,
                    request.BaseProductName,
                    request.BaseProductDisplayName,
                    request.BaseProductVersion,
                    request.FeatureDescription,
                    isStackableLicense,
                    request.MaxCount
                    );

                Logger.MethodLog(_logWriter, "RMSLicenseManager.RegisterFeature", false);
                return new FeatureRegisterResponse()
                {
                    NewlyAddedFeatureId = value
                };
            }
            finally
            {
                _dataAccess.CloseDb();
            }
        }

        /// <summary>
        /// Null base product name or version becomes an empty string. Feature name and version are
        /// trimmed and must not be null. The store's UnregisterFeature decides the returned status.
        /// </summary>
        public FeatureUnregisterResponse UnregisterFeature(FeatureUnregisterRequest request)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.UnRegisterFeature", true);
            try
            {
                _dataAccess.OpenDb();
                FeatureUnregisterStatus status = _dataAccess.UnregisterFeature(
                    request.BaseProductName != null ? request.BaseProductName.Trim() : string.Empty,
                    request.BaseProductVersion != null ? request.BaseProductVersion.Trim() : string.Empty,
                    request.FeatureName.Trim(),
                    request.FeatureVersion.Trim());

                Logger.MethodLog(_logWriter, "RMSLicenseManager.UnRegisterFeature", false);
                return new FeatureUnregisterResponse()
                {
                    FeatureUnregisterStatus = status
                };
            }
            finally
            {
                _dataAccess.CloseDb();
            }
        }

        /// <summary>
        /// Extracts the activation id from a license string. Backslashes are removed and the string
        /// is split on '#'. The first segment containing "AID" is split on '=', and the first 36
        /// characters after the '=' are taken. Example: a segment "AID=" followed by 40 characters
        /// yields the first 36 of them. A value shorter than 36 characters, or no such segment,
        /// leaves activationId unchanged.
        /// </summary>
        private void GetActivationId(string licenseString, ref string activationId)
        {
            string[] parts = licenseString.Replace(@"\", string.Empty).Split('#');
            if (!parts.Any())
            {
                return;
            }

            string? aidString = parts.FirstOrDefault(p => p.Contains("AID"));
            if (string.IsNullOrEmpty(aidString))
            {
                return;
            }

            string[] aidParts = aidString.Split('=');
            // The length check keeps Substring from throwing on a short value.
            if (aidParts.Length >= 2 && aidParts[1].Length >= 36)
            {
                activationId = aidParts[1].Substring(0, 36);
            }
        }

        /// <summary>
        /// Probes whether RMS grants the feature now. Success yields Licensed. Codes 155 and 26 are
        /// logged and rethrown, so callers such as GetStackableLicenseInformation and
        /// GetFeaturesFromRms can mark the feature as time tampered. Other RMS errors are turned
        /// into Failed or Invalid. With retry true, one repeat is made for the single code handled
        /// that way.
        /// </summary>
        public LicenseStatus IsLicenseActive(string featureName, string featureVersion, string licenseType = "", bool retry = false)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.IsLicenseActive", true);
            int handle = 0;
            uint requestHandle = 1;
            object reserved = null;
            LicenseStatus licenseStatus = LicenseStatus.Failed;
            try
            {
                // A return of 0 counts as licensed, and the handle is released straight away. A
                // non-zero return without an exception leaves the status at Failed.
                if (_rmsCore.LSRequest("LS_ANY", string.Empty, featureName, featureVersion, ref requestHandle, null, ref reserved, ref handle) == 0)
                {
                    licenseStatus = LicenseStatus.Licensed;
                    if (_isInstallingLicense)
                    {
                        System.Threading.Thread.Sleep(1000);
                        _isInstallingLicense = false;
                    }
                    _rmsCore.LSRelease(handle, requestHandle, null);
                }
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                // The numeric cases are RMS error codes. The code reacts to each one as written,
                // with its own log message and resulting status.
                var rmsErrorCode = rmsCoreException.getErrorCode();
                switch (rmsErrorCode)
                {
                    case 155:
                        // Logs the trial-date-restriction message and rethrows. The assignment
                        // before the throw does not reach the caller.
                        Logger.Error(_logWriter, "RMSLicenseManager.IsLicenseActive", string.Format(Resource.LOG_TRIALDATERESTRICTION_DETECTED, licenseType, featureName, featureVersion));
                        licenseStatus = LicenseStatus.Invalid;
                        throw;

                    case 26:
                        // Logs the time-tamper message and rethrows, like the case above.
                        Logger.Error(_logWriter, "RMSLicenseManager.IsLicenseActive", string.Format(Resource.LOG_TIMETAMPER_DETECTED, licenseType, featureName, featureVersion));
                        licenseStatus = LicenseStatus.Invalid;
                        throw;

                    case 18:
                    // Logged only at trace level. Code 37 gives Invalid and code 18 gives Failed.
                    case 37:
                        Logger.Trace(_logWriter, "RMSLicenseManager.IsLicenseActive", string.Format(Resource.LOG_RMS_ERROR_WITH_FEATURE_NAME, rmsCoreException.getErrorMessage(), featureName, featureVersion));
                        licenseStatus = rmsCoreException.getErrorCode() == 37
                            ? LicenseStatus.Invalid
                            : LicenseStatus.Failed;
                        break;

                    case 3355447302:
                        // Newlines are removed from the message so it is logged on one line.
                        StringBuilder sb = new StringBuilder(string.IsNullOrEmpty(featureName) ?
                            string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage())
                            : string.Format(Resource.LOG_RMS_ERROR_WITH_FEATURE_NAME, rmsCoreException.getErrorMessage(), featureName, featureVersion));
                        Logger.Error(_logWriter, "RMSLicenseManager.IsLicenseActive", sb.ToString().Replace(Environment.NewLine, ""));

                        // The recursive call passes retry as false, so this code is retried at
                        // most once per call.
                        if (retry)
                        {
                            Logger.Warning(_logWriter, "RMSLicenseManager.IsLicenseActive", "retry");
                            return IsLicenseActive(featureName, featureVersion, licenseType, false);
                        }
                        licenseStatus = LicenseStatus.Failed;
                        break;

                    default:

                        var errorMessage = string.IsNullOrEmpty(featureName) ?
                            string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage())
                            : string.Format(Resource.LOG_RMS_ERROR_WITH_FEATURE_NAME, rmsCoreException.getErrorMessage(), featureName, featureVersion);

                        Logger.Error(_logWriter, "RMSLicenseManager.IsLicenseActive", errorMessage);
                        licenseStatus = LicenseStatus.Failed;
                        break;
                }
            }
            Logger.MethodLog(_logWriter, "RMSLicenseManager.IsLicenseActive", false);
            return licenseStatus;
        }

        /// <summary>
        /// Releases this caller's share of RMS. While other users remain, only the counter drops.
        /// The thread that brings the count to zero runs VLScleanup under the lock and clears
        /// RmsInitialized. Any exception during cleanup is logged as a warning and not rethrown.
        /// </summary>
        public void CleanupRmsResource()
        {
            if (RmsInstanceCounter > 0)
                DecreaseRmsInstanceCounter();
            if (RmsInstanceCounter > 0)
                return;
            Monitor.Enter(LockObject);
            try
            {
                // The count is checked again under the lock, the same double check that
                // InitializeRms does.
                if (RmsInstanceCounter > 0)
                    DecreaseRmsInstanceCounter();
                if (RmsInstanceCounter > 0)
                    return;
                if (RmsInitialized)
                {
                    _rmsCore.VLScleanup();
                    SetRmsInitState(false);
                    // The count is already zero here, so this call returns without changing it.
                    DecreaseRmsInstanceCounter();
                }
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                Logger.Warning(_logWriter, "CleanupRmsResource", rmsCoreException.getErrorMessage());
            }
            catch (Exception ex)
            {
                Logger.Warning(_logWriter, "CleanupRmsResource", ex.Message);
            }
            finally
            {
                Monitor.Exit(LockObject);
            }
        }

        /// <summary>
        /// Returns the first entry with the exact name and version. When none matches, it returns
        /// the type's default value.
        /// </summary>
        private static VLSlicenseInfo GetFeature(VLSlicenseInfo[] licenseInfos, string featureName, string featureVersion)
        {
            return licenseInfos.FirstOrDefault(x => x.feature_name == featureName && x.version == featureVersion);
        }

        /// <summary>
        /// Copies one RMS license info into a feature info, so it can build a LicenseInformation
        /// the same way entries from GetVLSFeatureInfo do. birth_day, death_day and capacity are
        /// cast to int.
        /// </summary>
        private VLSFeatureInfo GetFeatureInfo(VLSlicenseInfo licenseInfo)
        {
            VLSFeatureInfo featureInfo = new VLSFeatureInfo
            {
                structSz = Marshal.SizeOf(new VLSFeatureInfo()),
                birth_day = (int)licenseInfo.birth_day,
                capacity = (int)licenseInfo.capacity,
                capacity_flag = licenseInfo.capacity_flag,
                check_time_tamper = licenseInfo.check_time_tamper,
                cl_lock_info = licenseInfo.cl_lock_info,
                commuter_max_checkout_days = licenseInfo.commuter_max_checkout_days,
                concurrency = licenseInfo.concurrency,
                conversion_time = licenseInfo.conversion_time,
                death_day = (int)licenseInfo.death_day,
                elan_key_flag = licenseInfo.elan_key_flag,
                feature_name = licenseInfo.feature_name,
                grace_period_calendar_days = licenseInfo.grace_period_calendar_days,
                grace_period_elapsed_hours = licenseInfo.grace_period_elapsed_hours,
                grace_period_flag = licenseInfo.grace_period_flag,
                holding_crit = licenseInfo.holding_crit,
                hold_time = licenseInfo.hold_time,
                isCommuter = licenseInfo.isCommuter,
                isRedundant = licenseInfo.isRedundant,
                is_additive = licenseInfo.is_additive,
                is_node_locked = licenseInfo.is_node_locked,
                is_standalone = licenseInfo.is_standalone,
                key_life_time = licenseInfo.key_life_time,
                license_version = licenseInfo.license_version,
                lic_type = licenseInfo.lic_type,
                local_request_lockcrit_flag = licenseInfo.local_request_lockcrit_flag,
                local_request_lockcrit_float = licenseInfo.local_request_lockcrit_float,
                local_request_lockcrit_min_num = licenseInfo.local_request_lockcrit_min_num,
                local_request_lockcrit_required = licenseInfo.local_request_lockcrit_required,
                locking_crit = licenseInfo.locking_crit,
                log_encrypt_level = licenseInfo.log_encrypt_level,
                majority_rule = licenseInfo.majority_rule,
                meter_value = licenseInfo.meter_value,
                num_licenses = licenseInfo.num_licenses,
                num_servers = licenseInfo.num_servers,
                num_subnets = licenseInfo.num_subnets,
                overdraft_flag = licenseInfo.overdraft_flag,
                overdraft_hours = licenseInfo.overdraft_hours,
                overdraft_users = licenseInfo.overdraft_users,
                plain_vendor_info = licenseInfo.plain_vendor_info,
                server_locking_info = licenseInfo.server_locking_info,
                sharing_crit = licenseInfo.sharing_crit,
                sharing_limit = licenseInfo.sharing_limit,
                site_license_info = licenseInfo.site_license_info,
                soft_num_licenses = licenseInfo.soft_num_licenses,
                trial_calendar_period_left = licenseInfo.trial_calendar_period_left,
                trial_current_status = licenseInfo.trial_current_status,
                trial_days_count = licenseInfo.trial_days_count,
                trial_elapsed_hours = licenseInfo.trial_elapsed_hours,
                trial_elapsed_period_left = licenseInfo.trial_executions_left,
                trial_executions_left = licenseInfo.trial_executions_left,
                trial_execution_count = licenseInfo.trial_execution_count,
                vendor_info = licenseInfo.vendor_info,
                version = licenseInfo.version,
                vm_detection = licenseInfo.vm_detection
            };
            return featureInfo;
        }

        /// <summary>
        /// Builds LicenseInformation entries for stackable licenses, which are the ones whose
        /// vendor info has a non-empty compatiblePacks JSON value. An entry is made only when the
        /// lservrc file has a line with the same hash. A license whose vendor info fails validation
        /// is skipped silently.
        /// </summary>
        private List<LicenseInformation> GetStackableLicenseInformation(VLSlicenseInfo[] licenseInfos, List<LicenseAttribute> licenses, Dictionary<string, string> hashAndAidDictionary, bool onlyLatestStackable)
        {
            List<LicenseInformation> featureList = new();
            List<string> lostPackFeatureList = new();
            foreach (var licenseInfo in licenseInfos)
            {
                try
                {
                    // GetVendorInfo throws LicenseValidationException for empty or invalid vendor
                    // info. The catch at the bottom of the loop then skips this license.
                    Dictionary<string, string> vendorInfo = GetVendorInfo(licenseInfo.vendor_info);
                    if (vendorInfo.TryGetValue(VendorInfoAttributes.compatiblePacks.ToString(), out string compatiblePacks) && !string.IsNullOrEmpty(compatiblePacks))
                    {
                        var compatibleLicensePacks = JsonConvert.DeserializeObject<CompatibleLicensePacks>(compatiblePacks);
                        if (compatibleLicensePacks != null)
                        {

                            // With onlyLatestStackable, a starter or acceptable pack with
                            // license_state 0 is dropped unless an earlier expansion pack with
                            // license_state 1 had the same "name version". Each such expansion
                            // pack lets one pack through. Example: entries in the order
                            // expansion(state 1) then starter(state 0) keep the starter. In the
                            // reverse order the starter is dropped. So the result depends on the
                            // order of licenseInfos.
                            if (onlyLatestStackable && !string.IsNullOrEmpty(compatibleLicensePacks.Type))
                            {
                                string featureNameWithVersion = licenseInfo.feature_name + " " + licenseInfo.version;
                                if ((compatibleLicensePacks.Type.Equals("starterPack", StringComparison.InvariantCultureIgnoreCase) ||
                                    compatibleLicensePacks.Type.Equals("acceptablePack", StringComparison.InvariantCultureIgnoreCase)) &&
                                    licenseInfo.license_state == 0)
                                {

                                    if (!lostPackFeatureList.Contains(featureNameWithVersion))
                                        continue;
                                    else
                                        lostPackFeatureList.Remove(featureNameWithVersion);
                                }
                                else if (compatibleLicensePacks.Type.Equals("expansionPack", StringComparison.InvariantCultureIgnoreCase) &&
                                    licenseInfo.license_state == 1)
                                {
                                    lostPackFeatureList.Add(featureNameWithVersion);
                                }
                            }

                            VLSFeatureInfo featureInfo = GetFeatureInfo(licenseInfo);
                            // Licenses with no stored line of the same hash get no entry.
                            var license = licenses.FirstOrDefault(lc => lc.Hash == licenseInfo.license_hash);
                            if (license != null)
                            {
                                var licenseData = new[] { licenseInfo };
                                // The Aid lookup cannot miss, because hashAndAidDictionary was
                                // filled from the same hash match. licType is present, because
                                // MapVendorInfoToLicenseType throws when it is missing.
                                featureList.Add(new LicenseInformation(featureInfo, license.ActivationDate, licenseData)
                                {
                                    Aid = hashAndAidDictionary[licenseInfo.license_hash],
                                    LicenseModelType = vendorInfo[VendorInfoAttributes.licType.ToString()],
                                    CompatiblePacks = compatibleLicensePacks
                                });
                                // Only licenses that are still valid are probed. A 26 or 155 error
                                // from IsLicenseActive sets the tampered flag. Any other core
                                // exception ends the probe without changing the entry.
                                if (featureList.LastOrDefault().ExpiresString == "Never" || featureList.LastOrDefault().ExpirationDate >= DateTime.UtcNow)
                                {
                                    try
                                    {
                                        IsLicenseActive(licenseInfo.feature_name, licenseInfo.version, featureList.LastOrDefault().LicenseModelType, true);
                                    }
                                    catch (RMSLicenseCoreException rmsCoreException)
                                    {
                                        if (rmsCoreException.getErrorCode() == 26 ||
                                            rmsCoreException.getErrorCode() == 155)
                                        {
                                            featureList.LastOrDefault().IsFeatureTimeTampered = true;
                                        }
                                    }
                                }
                                
                            }
                            
                        }
                    }
                }
                catch(LicenseValidationException) { }
            }
            return featureList;

        }


        /// <summary>
        /// Collects RMS licenses that have a stored lservrc line. First come all stackable entries
        /// from GetStackableLicenseInformation. Then come non-stackable features, either the single
        /// named one or every feature found by walking the feature index. Entries still missing an
        /// Aid are then filled in and probed. Errors during collection are logged, and whatever was
        /// gathered is still post-processed. Entries whose license type ends up empty are removed
        /// before returning.
        /// </summary>
        private List<LicenseInformation> GetFeaturesFromRms(string featureName = "", string featureVersion = "", bool onlyLatestStackable = false)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", true);
            uint status = 0;
            List<LicenseInformation> featList = new List<LicenseInformation>();
            VLSFeatureInfo featInfo = new VLSFeatureInfo();
            VLSlicenseInfo[] licenseInfos = Array.Empty<VLSlicenseInfo>();
            Dictionary<string, string> hashAndAidDictionary = new Dictionary<string, string>();
            // If this returns 10, the feature loop below is skipped, and only the stackable
            // entries remain.
            status = GetVLSLicenseInfo(ref licenseInfos);
            try
            {
                var licenses = ReadLicenseFile();

                foreach (var licenseInfo in licenseInfos)
                {
                    var license = licenses.FirstOrDefault(lc => lc.Hash == licenseInfo.license_hash);
                    if (license != null)
                    {
                        // Maps license hash to activation id for use when filling in Aid later.
                        // Add throws on a repeated hash, and the catch below then logs the error
                        // and skips the rest of collection.
                        hashAndAidDictionary.Add(licenseInfo.license_hash, license.Aid);
                    }
                }

                var stackableFeatureList = GetStackableLicenseInformation(licenseInfos, licenses, hashAndAidDictionary, onlyLatestStackable);
                featList.AddRange(stackableFeatureList);

                featInfo.structSz = Marshal.SizeOf(new VLSFeatureInfo());
                int index = 0;
                // The loop stops when GetVLSFeatureInfo maps its result to 10. It can also stop
                // through the breaks in the named branch.
                while (status != 10)
                {
                    // With a name, only the current index (0 on the first pass) is read. The loop
                    // ends after that one entry, whether it was added or not.
                    if (!string.IsNullOrEmpty(featureName))
                    {
                        status = GetVLSFeatureInfo(featureName, featureVersion, index, ref featInfo);
                        if (status != 0)
                            break;
                        // The feature info carries no hash, so its hash is taken from the license
                        // info with the same name and version.
                        var licInfo = licenseInfos.FirstOrDefault(linfo => linfo.feature_name == featInfo.feature_name && linfo.version == featInfo.version);

                        var licn = licenses.FirstOrDefault(lc => lc.Hash == licInfo.license_hash);
                        // Skips a feature with no stored line, or one whose hash is already in the
                        // list, such as a stackable entry added above.
                        if (licn == null || featList.Any(x => x.LicenseHash == licn.Hash))
                            break;

                        featList.Add(new LicenseInformation(featInfo, licn.ActivationDate, licenseInfos));
                        break;
                    }
                    else
                    {
                        // Without a name, the index walks every feature RMS knows. A feature is
                        // added only on status 0, when it has a stored line and its hash is not
                        // yet listed.
                        status = GetVLSFeatureInfo(null, null, index, ref featInfo);
                        //status == 0, some feature
                        if (status == 0)
                        {
                            var licInfo = licenseInfos.FirstOrDefault(linfo => linfo.feature_name == featInfo.feature_name && linfo.version == featInfo.version);

                            var licn = licenses.FirstOrDefault(lc => lc.Hash == licInfo.license_hash);
                            if (licn != null && !featList.Any(x => x.LicenseHash == licn.Hash))
                            {
                                featList.Add(new LicenseInformation(featInfo, licn.ActivationDate, licenseInfos));
                            }
                        }
                    }
                    index++;
                }
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", rmsCoreException.getErrorMessage());
            }
            catch (Exception ex)
            {
                Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", ex.Message);
            }

            // These entries come from the feature walk and have no Aid yet. Each gets its Aid,
            // license model type and compatible packs from its license info, and is probed when
            // still valid.
            foreach (var feature in featList.Where(x => string.IsNullOrEmpty(x.Aid)))
            {
                var licenseInfoData = licenseInfos.FirstOrDefault(linfo => linfo.feature_name == feature.FeatureName && linfo.version == feature.FeatureVersion);
                if (hashAndAidDictionary.ContainsKey(licenseInfoData.license_hash))
                {
                    feature.Aid = hashAndAidDictionary[licenseInfoData.license_hash];
                }
                try
                {
                    var vendorInfo = GetVendorInfo(licenseInfoData.vendor_info);
                    // Invalid vendor info throws LicenseValidationException and leaves the type
                    // empty. The RemoveAll at the end then drops such entries.
                    feature.LicenseModelType = vendorInfo[VendorInfoAttributes.licType.ToString()];
                    if (vendorInfo.ContainsKey(VendorInfoAttributes.compatiblePacks.ToString()))
                    {
                        var compatiblePack = JsonConvert.DeserializeObject<CompatibleLicensePacks>(vendorInfo[VendorInfoAttributes.compatiblePacks.ToString()]);
                        feature.CompatiblePacks = compatiblePack;
                    }
                }
                catch (LicenseValidationException)
                {
                    feature.LicenseModelType = string.Empty;
                }
                // Same probe as for stackable entries: 26 or 155 marks the feature as time
                // tampered, and any other core error is ignored.
                if (feature.ExpiresString == "Never" || feature.ExpirationDate >= DateTime.UtcNow)
                {
                    try
                    {
                        IsLicenseActive(licenseInfoData.feature_name, licenseInfoData.version, feature.LicenseModelType, true);
                    }
                    catch (RMSLicenseCoreException rmsCoreException)
                    {
                        if (rmsCoreException.getErrorCode() == 26 ||
                                            rmsCoreException.getErrorCode() == 155)
                        {
                            feature.IsFeatureTimeTampered = true;
                        }
                    }
                }
            }
            // Removes entries whose vendor info did not give a valid license type, such as those
            // set to empty in the catch above.
            featList.RemoveAll(f => f.LicenseModelType.Equals(string.Empty));
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", false);
            return featList;
        }

        /// <summary>
        /// Same collection as the name-based overload, but for a given set of features. All
        /// stackable licenses are gathered first. Each requested feature not already covered is
        /// then looked up by name, and new entries are filled in and probed the same way. Licenses
        /// with no stored line are logged by feature name.
        /// </summary>
        private List<LicenseInformation> GetFeaturesFromRms(IEnumerable<Feature> features, bool onlyLatestStackable = false)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", true);
            uint status = 0;
            List<LicenseInformation> featList = new();
            VLSFeatureInfo featInfo = new();
            VLSlicenseInfo[] licenseInfos = Array.Empty<VLSlicenseInfo>();
            Dictionary<string, string> hashAndAidDictionary = new();
            status = GetVLSLicenseInfo(ref licenseInfos);
            try
            {
                var licenses = ReadLicenseFile();

                foreach (var licenseInfo in licenseInfos)
                {
                    var license = licenses.FirstOrDefault(lc => lc.Hash == licenseInfo.license_hash);
                    if (license != null)
                    {
                        hashAndAidDictionary.Add(licenseInfo.license_hash, license.Aid);
                    }
                    else
                    {
                        Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", "No matching license hash found for feature: " + licenseInfo.feature_name);
                    }
                }

                var stackableFeatureList = GetStackableLicenseInformation(licenseInfos, licenses, hashAndAidDictionary, onlyLatestStackable);
                featList.AddRange(stackableFeatureList);

                featInfo.structSz = Marshal.SizeOf(new VLSFeatureInfo());

                // Requested features already covered by a stackable entry are not queried again.
                foreach (var feature in features.Where(f => !LicenseHelper.IsFeatureNameAndVersionExisting(featList, f.Name, f.Version)))
                {
                    var index = 0;
                    status = 0;
                    // For each remaining feature a single call at index 0 is made. The break then
                    // ends the loop, so only one RMS entry per feature is looked at.
                    while (status != 10)
                    {
                        status = GetVLSFeatureInfo(feature.Name, feature.Version, index, ref featInfo);

                        //status == 0, some feature
                        if (status == 0)
                        {
                            var licInfo = GetFeature(licenseInfos, featInfo.feature_name, featInfo.version);

                            var license = licenses.FirstOrDefault(lc => lc.Hash == licInfo.license_hash);
                            // As in the other overload, an entry needs a stored line with the same
                            // hash and must not already be listed.
                            if (license != null && !featList.Any(x => x.LicenseHash == license.Hash))
                            {
                                featList.Add(new LicenseInformation(featInfo, license.ActivationDate, licenseInfos));
                            }
                        }
                        index++;
                        break;
                    }
                }
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", rmsCoreException.getErrorMessage());
            }
            catch (Exception ex)
            {
                Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", ex.Message);
            }

            foreach (var feature in featList.Where(x => string.IsNullOrEmpty(x.Aid)))
            {
                var licenseInfoData = GetFeature(licenseInfos, feature.FeatureName, feature.FeatureVersion);
                // The null fallback keeps ContainsKey from receiving a null hash, which Dictionary
                // would reject with an exception.
                if (hashAndAidDictionary.ContainsKey(licenseInfoData.license_hash ?? string.Empty))
                {
                    feature.Aid = hashAndAidDictionary[licenseInfoData.license_hash];
                }
                try
                {
                    var vendorInfo = GetVendorInfo(licenseInfoData.vendor_info);
                    feature.LicenseModelType = vendorInfo[VendorInfoAttributes.licType.ToString()];
                    if (vendorInfo.ContainsKey(VendorInfoAttributes.compatiblePacks.ToString()))
                    {
                        var compatiblePack = JsonConvert.DeserializeObject<CompatibleLicensePacks>(vendorInfo[VendorInfoAttributes.compatiblePacks.ToString()]);
                        feature.CompatiblePacks = compatiblePack;
                    }
                }
                catch (LicenseValidationException)
                {
                    feature.LicenseModelType = string.Empty;
                }
                if (feature.ExpiresString == "Never" || feature.ExpirationDate >= DateTime.UtcNow)
                {
                    try
                    {
                        IsLicenseActive(licenseInfoData.feature_name, licenseInfoData.version, feature.LicenseModelType, true);
                    }
                    catch (RMSLicenseCoreException rmsCoreException)
                    {
                        // Every core error from the probe is logged here. Only 26 and 155 change
                        // the entry.
                        Logger.Error(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", rmsCoreException.getErrorMessage());
                        if (rmsCoreException.getErrorCode() == 26 ||
                                            rmsCoreException.getErrorCode() == 155)
                        {
                            feature.IsFeatureTimeTampered = true;
                        }
                    }
                }
            }
            featList.RemoveAll(f => f.LicenseModelType.Equals(string.Empty));
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetFeaturesFromRms", false);
            return featList;
        }

        /// <summary>
        /// Fetches every license RMS holds into vlslicenseInfos and returns a status. Code 10 is
        /// returned as 10. Code 133 is retried once, because the recursive call passes retry false.
        /// Any other core error is logged and leaves status 0.
        /// </summary>
        private uint GetVLSLicenseInfo(ref VLSlicenseInfo[] vlslicenseInfos, bool retry = true)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", true);
            uint status = 0;
            try
            {
                status = _rmsCore.VLSgetLicenseInfo(ref vlslicenseInfos);

                Logger.Info(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", $"Status:{status}, IsRetry:{retry}");
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                switch (rmsCoreException.getErrorCode())
                {
                    case 10:
                        status = 10;
                        break;
                    case 133:
                        Logger.Error(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                        if (retry)
                        {
                            Logger.Warning(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", "Retry to get VLSLicenseInfo");
                            status = GetVLSLicenseInfo(ref vlslicenseInfos, false);
                        }
                        else
                        {
                            Logger.Warning(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", "Skipping retry to get VLSLicenseInfo");
                        }
                        break;
                    default:
                        Logger.Error(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                        break;
                }
            }
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVLSLicenseInfo", false);
            return status;
        }

        /// <summary>
        /// Reads the feature entry at the given index, for the given name and version or for any
        /// feature when both are null. Codes 3, 4, 10 and 18 are all returned as 10, which callers
        /// use as the stop signal. Code 133 is retried once. Other core errors are logged and
        /// return status 0.
        /// </summary>
        private uint GetVLSFeatureInfo(string featureName, string featureVersion, int index, ref VLSFeatureInfo vlsFeatureInfo, bool retry = true)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", true);
            uint status = 0;
            try
            {
                status = _rmsCore.VLSgetFeatureInfo(featureName, featureVersion, index, ref vlsFeatureInfo);

                Logger.Info(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", $"Status:{status}, Index:{index}, IsRetry:{retry}");
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                switch (rmsCoreException.getErrorCode())
                {
                    case 133:
                        Logger.Error(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                        if (retry)
                        {
                            Logger.Warning(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", "Retry to get VLSFeatureInfo");
                            status = GetVLSFeatureInfo(featureName, featureVersion, index, ref vlsFeatureInfo, false);
                        }
                        else
                        {
                            Logger.Warning(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", "Skipping retry to get VLSFeatureInfo");
                        }
                        break;
                    case 3:
                    case 4:
                    case 10:
                    case 18:
                        status = 10;
                        break;
                    default:
                        Logger.Error(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                        break;
                }
            }
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVLSFeatureInfo", false);
            return status;
        }

        /// <summary>
        /// Parses vendor info written as bracketed "key,value" items into a dictionary. Example:
        /// "[licType,perpetual][compatiblePacks,{...}]" gives licType=commerce and
        /// compatiblePacks={...}. Null or empty input throws LicenseValidationException. Input with
        /// no bracketed items returns an empty dictionary without validation.
        /// </summary>
        private Dictionary<string, string> GetVendorInfo(string vendorInfo)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVendorInfo", true);
            Dictionary<string, string> licenseInfo = new Dictionary<string, string>();
            if (string.IsNullOrEmpty(vendorInfo))
            {
                Logger.Error(_logWriter, "RMSLicenseManager.GetVendorInfo", Resource.CLC_LICENSE_INVALID_ERROR);
                throw new LicenseValidationException(Resource.CLC_LICENSE_INVALID_ERROR);
            }
            // Newlines are removed first. The regex then captures the text between each '[' and
            // the next ']'.
            var vendorInfoCollection = Regex
                .Matches(vendorInfo.Replace(Environment.NewLine, string.Empty), @"\[([^]]*)\]")
                .Cast<Match>().Select(x => x.Groups[1].Value).ToList();
            if (!vendorInfoCollection.Any())
            {
                return licenseInfo;
            }
            // If any item mentions compatiblePacks, the mapping must produce a compatiblePacks
            // key. Otherwise it throws.
            var hasStackableLicense = vendorInfoCollection.Any(p => p.Contains(VendorInfoAttributes.compatiblePacks.ToString()));
            licenseInfo = MapVendorInfoToLicenseType(vendorInfoCollection, hasStackableLicense);
            Logger.MethodLog(_logWriter, "RMSLicenseManager.GetVendorInfo", false);
            return licenseInfo;
        }

        /// <summary>
        /// Sets RMS up for standalone use against the lservrc file, once per process. Later callers
        /// only increment the shared counter. If VLScontrolRemoteSession fails or an RMS exception
        /// is raised, the counter stays unchanged, so the next call tries the full setup again.
        /// </summary>
        public void InitializeRms()
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.InitializeRms", true);

            // Fast path outside the lock when RMS is already counted as in use.
            if (RmsInstanceCounter > 0)
            {
                IncreaseRmsInstanceCounter();
                return;
            }

            Monitor.Enter(LockObject);
            try
            {
                // Checked again under the lock, so two threads that both saw 0 do not both
                // initialise.
                if (RmsInstanceCounter > 0)
                {
                    IncreaseRmsInstanceCounter();
                    return;
                }

                // The contact server is set to "no-net" and the license file to DbPath, both
                // before VLSinitialize.
                _rmsCore.VLSsetContactServer("no-net");
                _rmsCore.VLSsetFileName(SentinelRMSCore.Constants.Constants.VLS_FILE_TYPE.VLS_LICENSE_FILE, DbPath);
                _rmsCore.VLSerrorHandle(0);
                // A non-zero result is logged. The method then returns without initialising, and
                // the finally block still releases the lock.
                uint status = _rmsCore.VLScontrolRemoteSession(0);
                if (status != 0U)
                {
                    Logger.Error(_logWriter, "RMSLicenseManager.InitializeRms", $"VLScontrolRemoteSession Failed. Return code: {status}");
                    return;
                }
                _rmsCore.VLSinitialize();
                SetRmsInitState(true);
                IncreaseRmsInstanceCounter();

                // With tracing enabled, the configured log path is used, or a fixed fallback path
                // when none is set. The trace level is set to 7.
                if (_appSettings.IsRmsTraceLogEnabled)
                {
                    int type = 0;
                    _rmsCore.VLSsetUserTraceFile(type, _appSettings.RmsLogSource ?? "C:\\JALBERIOLogs\\rms.trace.log.txt");
                    _rmsCore.VLSsetTraceLevel(7);
                }
            }
            catch (RMSLicenseCoreException rmsCoreException)
            {
                // Code 132 is ignored without a log entry, code 133 waits two seconds, and other
                // codes are logged. None of these increments the counter.
                uint errorCode = rmsCoreException.getErrorCode();
                switch (errorCode)
                {
                    case 132:
                        break;
                    case 133:
                        System.Threading.Thread.Sleep(2000);
                        break;
                    default:
                        Logger.Error(_logWriter, "RMSLicenseManager.InitializeRms", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                        break;
                }
            }
            catch (RMSLicenseInitializationException rmsCoreException)
            {
                // Initialization exceptions are logged unless their code is 132.
                if (rmsCoreException.getErrorCode() != 132)
                {
                    Logger.Error(_logWriter, "RMSLicenseManager.InitializeRms", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsCoreException.getErrorMessage()));
                }
            }
            finally
            {
                Monitor.Exit(LockObject);
            }

            Logger.MethodLog(_logWriter, "RMSLicenseManager.InitializeRms", false);

        }

        /// <summary>
        /// Inserts a feature record and returns the id the store assigns. A blank name or version
        /// returns 0 without writing anything. A non-empty grace license sets GraceStatus to 1.
        /// InstalledOn is a Unix timestamp in invariant culture when isInstalled is true, and empty
        /// otherwise. Grace license, product name and product version are trimmed, with null stored
        /// as empty.
        /// </summary>
        private int InstallFeatureOnXmlStore(string featureName, string featureVersion, string graceLicense, string productDisplayName, string productVersion,
            bool isInstalled = false, string baseProductName = null, string baseProductDisplayName = null, string baseProductVersion = null, string featureDescription = null,
            bool isStackable = false, int maxCount = 0, bool isStartGrace = false)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.InstallFeatureOnXmlStore", true);
            if (string.IsNullOrWhiteSpace(featureName) || string.IsNullOrWhiteSpace(featureVersion))
            {
                return 0;
            }

            int id = _dataAccess.AddFeature(new Features
            {
                Name = featureName,
                Version = featureVersion,
                BaseProductName = baseProductName,
                BaseProductVersion = baseProductVersion,
                GraceStatus = !string.IsNullOrEmpty(graceLicense) ? 1 : 0,
                IsInstalled = isInstalled,
                InstalledOn = isInstalled ? CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty,
                GraceLicense = graceLicense != null ? graceLicense.Trim() : string.Empty,
                ProductName = productDisplayName != null ? productDisplayName.Trim() : string.Empty,
                ProductVersion = productVersion != null ? productVersion.Trim() : string.Empty,
                UnInstalledOn = string.Empty,
                IsLicenseHistory = false,
                FeatureDescription = featureDescription,
                BaseProductDisplayName = baseProductDisplayName,
                MaxCount = maxCount,
                IsStackableLicense = isStackable
            }, isStartGrace);
            Logger.MethodLog(_logWriter, "RMSLicenseManager.InstallFeatureOnXmlStore", false);
            return id;
        }

        /// <summary>
        /// Turns the bracketed items into a dictionary and validates it. Each item is split at its
        /// first comma, so values may contain commas, such as JSON. For a repeated key the first
        /// value is kept. A value of "NULL" in any case becomes empty. licType must be present,
        /// "perpetual" is renamed to "commerce", and the result must be one of demo, grace,
        /// commerce, tech or trial. Any failure throws LicenseValidationException.
        /// </summary>
        private Dictionary<string, string> MapVendorInfoToLicenseType(List<string> vendorInfoCollection, bool hasStackableLicense = false)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager.MapVendorInfoToLicenseType", true);
            Dictionary<string, string> licenseInfo = new Dictionary<string, string>();
            foreach (string vendorInfoData in vendorInfoCollection)
            {
                // Example: "compatiblePacks,{\"a\":1,\"b\":2}" splits into the key compatiblePacks
                // and the whole JSON text as its value.
                string[] vendorData = vendorInfoData.Split(new[] { ',' }, 2);
                if (vendorData.Length > 1 && !licenseInfo.ContainsKey(vendorData[0]))
                {
                    licenseInfo.Add(vendorData[0], vendorData[1].ToUpper().Equals("NULL") ? string.Empty : vendorData[1]);
                }
            }
            if (!licenseInfo.ContainsKey(VendorInfoAttributes.licType.ToString()))
            {
                Logger.Error(_logWriter, "RMSLicenseManager.MapVendorInfoToLicenseType", Resource.CLC_LICENSE_INVALID_ERROR);
                throw new LicenseValidationException(Resource.CLC_LICENSE_INVALID_ERROR);
            }

            if (licenseInfo[VendorInfoAttributes.licType.ToString()] == "perpetual")
            {
                licenseInfo[VendorInfoAttributes.licType.ToString()] = "commerce";
            }
            var licType = licenseInfo[VendorInfoAttributes.licType.ToString()];
            // The check runs after the rename, so a perpetual license passes as commerce.
            if (!(licType == "demo" || licType == "grace" || licType == "commerce" || licType == "tech" || licType == "trial"))
            {
                Logger.Error(_logWriter, "RMSLicenseManager.MapVendorInfoToLicenseType", Resource.CLC_LICENSE_INVALID_ERROR);
                throw new LicenseValidationException(Resource.CLC_LICENSE_INVALID_ERROR);
            }

            // hasStackableLicense comes from GetVendorInfo. An item that mentions compatiblePacks
            // without parsing into that key makes the license invalid.
            if (hasStackableLicense && !licenseInfo.ContainsKey(VendorInfoAttributes.compatiblePacks.ToString()))
            {
                Logger.Error(_logWriter, "RMSLicenseManager.MapVendorInfoToStackableLicense", Resource.CLC_LICENSE_INVALID_ERROR);
                throw new LicenseValidationException(Resource.CLC_LICENSE_INVALID_ERROR);
            }

            Logger.MethodLog(_logWriter, "RMSLicenseManager.MapVendorInfoToLicenseType", false);
            return licenseInfo;
        }

        /// <summary>
        /// Decodes a license string into a CodeT using the RMS decode library. While decoding, the
        /// working directory is switched to the application base directory, and it is restored
        /// after a successful decode. A failed VLScgInitialize is only logged. A failed decode is
        /// logged and rethrown.
        /// </summary>
        private CodeT ReadLicense(string lic)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicense", true);
            string env = Environment.CurrentDirectory;
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            CodeT code = new CodeT();
            int handle = 0;
            RMSDKDecode rmsDecode = new();
            try
            {
                rmsDecode.VLScgInitialize(ref handle);
            }
            catch (RMSLicenseDecodeException rmsDecodeException)
            {
                Logger.Error(_logWriter, "RMSLicenseManager_ReadLicense", "RMSDecode fail with message: {0}", rmsDecodeException.getErrorMessage());
            }
            try
            {
                // The result buffer and the length passed with it are both 5200, the same size
                // used for hashing elsewhere in this class.
                var result = new StringBuilder(5200);
                int len = 5200;
                rmsDecode.VLScgDecodeLicenseExt(handle, lic, result, ref len, ref code);
            }
            catch (RMSLicenseDecodeException rmsDecodeException)
            {
                Logger.Error(_logWriter, "RMSLicenseManager_ReadLicenseInfo", string.Format(Resource.LOG_RMS_ERROR_GENERIC, rmsDecodeException.getErrorMessage()));
                throw;
            }
            rmsDecode.VLScgCleanup(ref handle);
            Environment.CurrentDirectory = env;
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicense", false);
            return code;
        }

        /// <summary>
        /// Returns one LicenseAttribute per line of the lservrc file. Each has the line itself, its
        /// activation id and its RMS hash, plus activation and deactivation dates from the
        /// feature-license record with the same activation id. Lines are collected only when the
        /// store holds at least one feature-license record. A missing file logs a warning and other
        /// errors are logged, and the list built so far is returned in both cases.
        /// </summary>
        private List<LicenseAttribute> ReadLicenseFile()
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicenseFile", true);
            List<LicenseAttribute> licenses = new List<LicenseAttribute>();
            try
            {
                var sb = new StringBuilder();
                int len = 5200;
                List<FeatureLicenses> featureLicenses = _dataAccess.GetAllFeatureLicenses();
                bool hasFeatureLicense = featureLicenses != null && featureLicenses.Any();
                foreach (string license in System.IO.File.ReadAllLines(DbPath))
                {
                    string activationId = string.Empty;
                    GetActivationId(license, ref activationId);
                    // The hash is written into sb, and the attribute below reads it before sb is
                    // cleared for the next line.
                    _rmsCore.VLScalculateLicenseHash(license, sb, ref len);

                    LicenseAttribute lcsAttribute = new LicenseAttribute
                    {
                        LicenseString = license,
                        Aid = activationId,
                        Hash = sb.ToString()
                    };

                    if (hasFeatureLicense)
                    {
                        var activation = featureLicenses.FirstOrDefault(act => act.ActivationId == lcsAttribute.Aid);
                        if (activation != null)
                        {
                            // A timestamp whose absolute value is under 1 counts as unset and
                            // gives an empty string. The activation date is a full
                            // invariant-culture date and time. The deactivation date is a short
                            // date only.
                            lcsAttribute.ActivationDate = Math.Abs(activation.ActivatedOn) < 1 ? string.Empty : CLCHelper.ConvertFromUnixTimestampToUtc(activation.ActivatedOn).ToString(System.Globalization.CultureInfo.InvariantCulture);
                            lcsAttribute.DeactivationDate = Math.Abs(activation.DeactivatedOn) < 1 ? string.Empty : CLCHelper.ConvertFromUnixTimestampToUtc(activation.DeactivatedOn).ToShortDateString();
                        }
                        licenses.Add(lcsAttribute);
                        sb.Clear();
                    }
                }
            }
            catch (System.IO.FileNotFoundException)
            {
                Logger.Warning(_logWriter, "RMSLicenseManager_ReadLicenseFile", Resource.ERROR_LICENSE_STORE_NOT_FOUND);
            }
            catch (Exception ex)
            {
                Logger.Error(_logWriter, "RMSLicenseManager_ReadLicenseFile", ex.Message);
            }
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicenseFile", false);
            return licenses;
        }

        /// <summary>
        /// Returns the RMS hash of the license and appends it to the caller's string as
        /// "#HASH=&lt;hash&gt;". Example: "L" with hash H becomes "L#HASH=H", and H is returned. An
        /// empty input returns empty and is left unchanged.
        /// </summary>
        private string ReadLicenseHash(ref string licenseString)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicenseHash", true);
            if (string.IsNullOrEmpty(licenseString))
            {
                return string.Empty;
            }
            var sb = new StringBuilder();
            int len = 5200;
            _rmsCore.VLScalculateLicenseHash(licenseString, sb, ref len);
            licenseString = $"{licenseString}#HASH={sb}";
            Logger.MethodLog(_logWriter, "RMSLicenseManager_ReadLicenseHash", false);
            return sb.ToString();
        }

        /// <summary>
        /// Accepts a license request as JSON, read into Licenses, or as a raw license string when
        /// parsing fails. The license string is decoded either way and the CodeT is returned. Type
        /// is set to GRACE.RMS for grace requests and OFFLINE.RMS otherwise. For raw input, a new
        /// License is built with the backslash-free string and the activation id taken from it.
        /// </summary>
        private CodeT GetLicensesFromRequest(string request, ref Licenses licenseRequest, bool isGrace)
        {
            Logger.MethodLog(_logWriter, "RMSLicenseManager_GetLicensesFromRequest", true);
            CodeT code;
            bool jsonSerialized = true;
            try
            {
                licenseRequest = JsonConvert.DeserializeObject<Licenses>(request);
            }
            catch
            {
                jsonSerialized = false;
            }
            // Raw input is decoded before its backslashes are removed. The stored LicenseString
            // below is the cleaned version.
            code = ReadLicense(jsonSerialized ? licenseRequest.License.LicenseString : request);
            if (jsonSerialized)
            {
                licenseRequest.License.Type = isGrace ? "GRACE.RMS" : "OFFLINE.RMS";
                return code;
            }

            // Backslashes are removed here as well as inside GetActivationId, so the stored string
            // and the extracted id match.
            request = request.Replace(@"\", string.Empty);
            string activationId = string.Empty;
            GetActivationId(request, ref activationId);

            licenseRequest.License = new License
            {
                LicenseString = request,
                ActivationId = activationId,
                Type = isGrace ? "GRACE.RMS" : "OFFLINE.RMS"
            };

            Logger.MethodLog(_logWriter, "RMSLicenseManager_GetLicensesFromRequest", false);
            return code;
        }
    }
}
