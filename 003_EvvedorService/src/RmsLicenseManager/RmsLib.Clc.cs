/*
 * Serves the licence service's data-contract operations. It either turns Dto requests into Ng
 * models for the same-named model overloads, or works directly on the licence store, the licence
 * file at DbPath and the SWM API. Every _dataAccess call runs inside InStore, which opens the
 * database, runs one delegate and closes it again. Online calls go through CallSwmApi, which takes
 * the current connection option from the store, the proxy from a fresh proxy store and the
 * credentials from the request, and turns web errors into ApiConnectionException. Activation
 * decodes a licence, appends its line to the licence file unless its hash is already there, and
 * adds a FeatureLicenses record. Deactivation finds the licence by activation id, rewrites the
 * file without its line and marks the record deactivated.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Evvedor.Common.Exceptions;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.Constants.Model;
using Evvedor.Service.Constants.Properties;
using Evvedor.Service.ExternalInterface.License.SwmApi.Model;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.Constants;
using Evvedor.Service.NextGen.LicenseStore.Implementation;
using Evvedor.Service.RmsLicenseManager.Helpers;
using Microsoft.Extensions.Logging.Abstractions;
using Newtonsoft.Json;
using SentinelRMSCore.RMSException;
using SentinelRMSDecode.Structs;
using Clc = Evvedor.Common.Dto.Common.Exceptions;
using Codes = Evvedor.Common.Service.ServerMessageCodes.CLCResponseCodes;
using Dto = Evvedor.Common.Dto.Services.DataContracts;
using Ng = Evvedor.Service.NextGen.RmsLicenseManager.Models;

namespace Evvedor.Service.RmsLicenseManager
{
    /// <summary>
    /// The licence manager's operations for the licence service (012), on the data contracts of its
    /// WCF interface (016). Online operations go to the SWM API of the current licensing environment.
    /// </summary>
    public partial class RmsLib
    {
        /// <summary>
        /// Cast to Utils.LockSelectors in GetSystemId, so every locking code sent or returned here
        /// (machine tag, activation, revocation) is computed from these same selectors.
        /// </summary>
        private const int LockSelector = 0x2004;

        /// <summary>Copies a model into the data contract of the same shape.</summary>
        public static T ToContract<T>(object model)
        {
            // The model goes through JSON and back, so Newtonsoft matches members by name: members
            // the target lacks are dropped, and target members the source lacks keep their
            // defaults. A null model serializes to "null" and comes back as default(T).
            return JsonConvert.DeserializeObject<T>(JsonConvert.SerializeObject(model));
        }

        public IEnumerable<Dto.FeatureInfo> GetFeatureInfo(Dto.GetFeatureInfoRequest request)
        {
            // Only Name and Version are carried over; a null Features list throws here before any
            // lookup.
            var features = request.Features.Select(f => new Ng.Feature { Name = f.Name, Version = f.Version }).ToList();
            // The Ng request gets null as its first argument. Each model result is copied into the
            // contract type, and ToList finishes the work before returning.
            return GetFeatureInfo(new Ng.GetFeatureInfoRequest(null, features)).Select(ToContract<Dto.FeatureInfo>).ToList();
        }

        public Dto.FeatureRegisterResponse RegisterFeature(Dto.FeatureRegisterRequest request)
        {
            try
            {
                // Arguments are passed by position, so their order must follow the
                // Ng.FeatureRegisterRequest constructor; the first one is null, as in the other
                // conversions here.
                return ToContract<Dto.FeatureRegisterResponse>(RegisterFeature(new Ng.FeatureRegisterRequest(null, request.FeatureName, request.FeatureVersion,
                    request.FeatureDescription, request.GraceLicense, request.IsInstaller, request.ProductDisplayName, request.BaseProductName,
                    request.BaseProductVersion, request.BaseProductDisplayName, request.MaxCount, request.LicensedQuantity, request.CompatiblePackType)));
            }
            catch (NextGen.Constants.Exceptions.RegisterFeatureException ex)
            {
                // Every model-level RegisterFeatureException is reported with the
                // bad-grace-licence code whatever its cause; only its message is kept, and other
                // exceptions pass through unchanged.
                throw new Clc.RegisterFeatureException(new ClcMessage((int)Codes.CLC_BAD_GRACE_LICENSE, ex.Message));
            }
        }

        public Dto.FeatureUnregisterResponse UnregisterFeature(Dto.FeatureUnregisterRequest request)
        {
            var response = UnregisterFeature(new Ng.FeatureUnregisterRequest(null, request.FeatureName, request.FeatureVersion, request.BaseProductName, request.BaseProductVersion));
            return new Dto.FeatureUnregisterResponse { FeatureUnregisterStatus = (int)response.FeatureUnregisterStatus };
        }

        public Dto.LicenseStatusResponse IsLicensed(Dto.LicenseStatusRequest request)
        {
            // The third and fourth arguments are fixed for every caller; the status value returned
            // is cast to int for the contract.
            return new Dto.LicenseStatusResponse { LicenseStatus = (int)IsLicenseActive(request.FeatureName, request.FeatureVersion, string.Empty, true) };
        }

        public Dto.ReadSystemIdResponse GetSystemId()
        {
            try
            {
                var selectors = (Utils.LockSelectors)LockSelector;
                // GetLockingCode takes the selectors by reference, so a local copy is passed
                // rather than the constant.
                return new Dto.ReadSystemIdResponse { SystemId = Utils.GetLockingCode(ref selectors) };
            }
            catch (RMSLicenseCoreException ex)
            {
                // Only RMSLicenseCoreException is wrapped, using its getErrorMessage text; any
                // other exception propagates as it is.
                throw new Clc.SystemIdReadException(new ClcMessage((int)Codes.CLC_READSYSTEMID_SYSTEM_EXCEPTION, ex.getErrorMessage()));
            }
        }

        public Dto.ProxySettingResponse GetProxyDetails()
        {
            // A new proxy store is created and opened on each call, so the values come from the
            // store and not from anything held in memory.
            var proxy = OpenProxyStore().GetProxySetting();
            return new Dto.ProxySettingResponse { IsManual = proxy.IsManual, ProxyHostUrl = proxy.ProxyHostUrl, ProxyPortNo = proxy.ProxyPortNo };
        }

        public Dto.ProxySettingResponse SetProxyDetails(Dto.ProxySettingRequest request)
        {
            OpenProxyStore().SetProxySetting(new ProxySettingDetails { IsManual = request.IsManual, ProxyHostUrl = request.ProxyHostUrl, ProxyPortNo = request.ProxyPortNo });
            // The answer is read back through a fresh store, so it shows what the store holds
            // after the write rather than echoing the request.
            return GetProxyDetails();
        }

        public Dto.GetMachineTagResponse GetMachineTag(Dto.GetMachineTagRequest request)
        {
            var tag = InStore(() => _dataAccess.GetMachineTag());
            // An empty store gives CLC_MACHINE_TAG_NOT_FOUND rather than a response with null
            // fields.
            if (tag == null)
            {
                throw new Clc.MachineTagException(new ClcMessage((int)Codes.CLC_MACHINE_TAG_NOT_FOUND, Resource.ERROR_LICENSE_STORE_TAG_NOT_FOUND));
            }
            // SystemId is read on each call, so a locking-code failure surfaces here as
            // SystemIdReadException even when the tag exists; IsOnline is always false in this
            // response.
            return new Dto.GetMachineTagResponse { MachineTag = tag.MachineTag, UtcStamp = tag.UtcStamp, SystemId = GetSystemId().SystemId, IsOnline = false };
        }

        public Dto.SetMachineTagResponse SetMachineTag(Dto.SetMachineTagRequest request)
        {
            // The stamp is taken once, so the stored value and the returned UtcStamp are
            // identical.
            var stamp = (long)CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow);
            // The delegate returns true only because InStore needs a result type.
            InStore(() => { _dataAccess.SetMachineTag(new SetMachineTagRequest { MachineTag = request.MachineTag }, stamp); return true; });
            return new Dto.SetMachineTagResponse { UtcStamp = stamp };
        }

        public IEnumerable<Dto.GraceLicenseDetails> GetGraceLicenseDetails()
        {
            // Only features whose grace has not started or is running are listed, and LicenseType
            // is always the name of LicenseStatus.grace.
            return InStore(() => _dataAccess.GetAllFeatures()).Where(f => f.GraceStatus == (int)FeatureGracePeriod.NotStarted || f.GraceStatus == (int)FeatureGracePeriod.InGrace)
                .Select(f => new Dto.GraceLicenseDetails { FeatureName = f.Name, FeatureVersion = f.Version, LicenseType = LicenseStatus.grace.ToString(), MaxCount = f.MaxCount }).ToList();
        }

        public IEnumerable<Dto.LicenseHistory> ReadLicenseHistory()
        {
            // Features and licences are read in two separate InStore calls, each with its own open
            // and close.
            var features = InStore(() => _dataAccess.GetAllFeatures());
            var licenses = InStore(() => _dataAccess.GetAllFeatureLicenses());
            var history = new List<Dto.LicenseHistory>();
            foreach (var feature in features)
            {
                // Because the foreach variable is fresh for each pass, every entry captures its
                // own feature's fields.
                Func<string, string, Dto.LicenseHistory> entry = (action, time) => new Dto.LicenseHistory
                {
                    BaseProductName = feature.BaseProductName, BaseProductVersion = feature.BaseProductVersion, BaseProductDisplayName = feature.BaseProductDisplayName,
                    ProductName = feature.ProductName, ProductVersion = feature.ProductVersion, FeatureName = feature.Name, FeatureVersion = feature.Version,
                    FeatureDescription = feature.FeatureDescription, Action = action, ActionDateTime = time
                };
                // Install and uninstall dates that are null or empty produce no entry. Entries
                // come out grouped by feature, not sorted by time.
                if (!string.IsNullOrEmpty(feature.InstalledOn)) history.Add(entry("Installed", feature.InstalledOn));
                if (!string.IsNullOrEmpty(feature.UnInstalledOn)) history.Add(entry("Uninstalled", feature.UnInstalledOn));
                // Licences whose FeatureId matches no feature never appear, including those stored
                // with an empty FeatureId when InstallLicense found no feature.
                foreach (var license in licenses.Where(l => l.FeatureId == feature.FeatureId))
                {
                    // Timestamps below 1 count as unset. Set ones are written with the invariant
                    // culture, so 5 becomes "5" with no grouping separators.
                    if (license.ActivatedOn >= 1) history.Add(entry("Activated", license.ActivatedOn.ToString(CultureInfo.InvariantCulture)));
                    if (license.DeactivatedOn >= 1) history.Add(entry("Deactivated", license.DeactivatedOn.ToString(CultureInfo.InvariantCulture)));
                }
            }
            return history;
        }

        public IEnumerable<Dto.LicenseDetails> GetAllLicenseDetails()
        {
            var licenses = InStore(() => _dataAccess.GetAllFeatureLicenses());
            return InStore(() => _dataAccess.GetAllFeatures()).Select(feature =>
            {
                // Each feature scans the whole licence list, so the work grows with features times
                // licences.
                var records = licenses.Where(l => l.FeatureId == feature.FeatureId).ToList();
                // DeactivatedOn >= 1 puts a record under deactivated. Otherwise, an ExpiredOn of 1
                // or more that lies before now makes it expired. An ExpiredOn below 1
                // (InstallLicense stores 0 for no expiry) or a later one makes it active.
                return new Dto.LicenseDetails
                {
                    BaseProductName = feature.BaseProductName, BaseProductVersion = feature.BaseProductVersion, BaseProductDisplayName = feature.BaseProductDisplayName,
                    ProductName = feature.ProductName, ProductVersion = feature.ProductVersion, FeatureName = feature.Name, FeatureVersion = feature.Version,
                    InstalledOn = feature.InstalledOn, UninstalledOn = feature.UnInstalledOn,
                    ActiveLicenses = records.Where(r => r.DeactivatedOn < 1 && (r.ExpiredOn < 1 || r.ExpiredOn >= CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow))).Select(r => Details<Dto.ActiveLicenseDetails>(r)).ToList(),
                    ExpiredLicenses = records.Where(r => r.DeactivatedOn < 1 && r.ExpiredOn >= 1 && r.ExpiredOn < CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow)).Select(r => Details<Dto.ExpiredLicenseDetails>(r)).ToList(),
                    DeactivatedLicenses = records.Where(r => r.DeactivatedOn >= 1).Select(r =>
                    {
                        // Details fills the fields shared by all three types. The where-constraint
                        // requires each of them to derive from ActiveLicenseDetails.
                        var details = Details<Dto.DeactivatedLicenseDetails>(r);
                        // Only deactivated entries carry DeactivatedOn, as an invariant-culture
                        // string.
                        details.DeactivatedOn = r.DeactivatedOn.ToString(CultureInfo.InvariantCulture);
                        return details;
                    }).ToList()
                };
            }).ToList();
        }

        public Dto.ActivateResponsev4 ActivateLicense(Dto.ActivateRequest request)
        {
            // Newtonsoft keeps the anonymous member names, so the body sends productKey, lockCode,
            // FeatureName and FeatureVersion. The request object also supplies the proxy
            // credentials.
            var licenses = CallSwmApi<Licenses>("activate", new { productKey = request.ProductKey, lockCode = GetSystemId().SystemId, request.FeatureName, request.FeatureVersion }, request);
            // A null answer, a missing License or an empty LicenseString are all reported alike,
            // as an invalid response from an unavailable API.
            if (licenses?.License == null || string.IsNullOrEmpty(licenses.License.LicenseString))
            {
                throw new Clc.ActivateLicenseException(new ClcMessage((int)Codes.CLC_SWMAPI_UNAVAILABLE, Resource.SWMAPI_INVALID_RESPONSE_FORMAT));
            }
            // Overwritten with the key the user entered, so InstallLicense stores it as
            // ProductKeyPartial.
            licenses.License.ProductKey = request.ProductKey;
            return InstallLicense(licenses, LicensingMethods.Online);
        }

        public Dto.ActivateResponsev4 ActivateLicenseOffline(Dto.ActivateOfflineRequest request)
        {
            var licenses = new Licenses();
            try
            {
                // The decoded licence is written into licenses through the reference; the last
                // argument is false here and true for a grace licence.
                GetLicensesFromRequest(request.ActivationContent, ref licenses, false);
            }
            catch (Exception ex)
            {
                // As RegisterFeature does for a grace licence, any failure to decode refuses the content.
                throw new Clc.ActivateLicenseException(new ClcMessage((int)Codes.CLC_OFFLINE_BAD_ACTIVATION_CONTENT, Resource.CLC_OFFLINE_ACTIVATION_INVALID_ERROR + " " + ex.Message));
            }
            return InstallLicense(licenses, LicensingMethods.Offline);
        }

        public Dto.StartGraceResponse StartGraceLicense(Dto.StartGraceRequest request)
        {
            // Takes the first feature with this name and version whose grace has not started and
            // that carries a grace licence string. A feature already in grace, or one without such
            // a string, gives the mismatch error.
            var feature = InStore(() => _dataAccess.GetAllFeatures()).FirstOrDefault(f => f.Name == request.FeatureName && f.Version == request.FeatureVersion
                && f.GraceStatus == (int)FeatureGracePeriod.NotStarted && !string.IsNullOrEmpty(f.GraceLicense));
            if (feature == null)
            {
                throw new Clc.ActivateLicenseException(new ClcMessage((int)Codes.CLC_START_GRACE_MISMATCH, Resource.CLC_START_GRACE_LICENSE_MISMATCH_ERROR));
            }
            var licenses = new Licenses();
            CodeT code;
            try
            {
                // The decoded CodeT is kept because the days left are computed from it after
                // installation.
                code = GetLicensesFromRequest(feature.GraceLicense, ref licenses, true);
            }
            catch (Exception)
            {
                // The cause of the decoding failure is dropped; callers only see the
                // invalid-grace-licence code.
                throw new Clc.ActivateLicenseException(new ClcMessage((int)Codes.CLC_START_GRACE_INVALID_LICENSE, Resource.CLC_START_GRACE_LICENSE_INVALID_ERROR));
            }
            // The activation response is not used; the grace response is built from the feature
            // and the decoded expiry.
            InstallLicense(licenses, LicensingMethods.StartGrace);
            var expiry = Utils.GetExpiryFromCodeT(code);
            // DateTime.MaxValue means no expiry and reports int.MaxValue. Otherwise days are
            // rounded up: 2.1 days left gives 3, 0.5 days past expiry gives 0, and 1.5 days past
            // gives -1.
            return new Dto.StartGraceResponse
            {
                FeatureName = feature.Name, FeatureVersion = feature.Version, BaseProductName = feature.BaseProductName, IsStackable = feature.IsStackableLicense,
                LicenseDaysLeft = expiry == DateTime.MaxValue ? int.MaxValue : (int)Math.Ceiling((expiry - DateTime.UtcNow).TotalDays)
            };
        }

        public Dto.DeactivateResponse DeactivateLicense(Dto.DeactivateRequest request)
        {
            // The licence is looked up first, so an unknown activation id fails without contacting
            // the server.
            var license = FindLicense(request.ActivationId);
            // Any API failure throws before RemoveLicense, so the local licence stays installed
            // when the server does not accept the revoke.
            CallSwmApi<object>("revoke", new { activationId = request.ActivationId, lockCode = GetSystemId().SystemId }, request);
            RemoveLicense(license);
            return new Dto.DeactivateResponse { DeactivateStatus = 0 };
        }

        public Dto.DeactivateOfflineResponse DeactivateOfflineApplyPermission(Dto.DeactivateOfflineRequest request)
        {
            var license = FindLicense(request.ActivationId);
            var permission = new Licenses();
            try
            {
                GetLicensesFromRequest(request.DeactivationContent, ref permission, false);
            }
            catch (Exception ex)
            {
                throw new Clc.LicenseReadException(new ClcMessage((int)Codes.CLC_OFFLINE_BAD_DEACTIVATION_CONTENT, ex.Message));
            }
            // The permission must name the same activation id as the request, or nothing is
            // removed.
            if (permission.License.ActivationId != request.ActivationId)
            {
                throw new Clc.LicenseValidationException(new ClcMessage((int)Codes.CLC_OFFLINE_DEACTIVATION_AID_MISMATCH, Resource.CLC_LICENSE_INVALID_ERROR));
            }
            // The licence line and record are removed before the release file is written.
            RemoveLicense(license);
            // The file name is the formatted activation id plus ".release" under the database
            // folder's Svc directory; WriteAllText replaces any existing file of that name.
            var filePath = Path.Combine(_appSettings.DataBaseFilePath, "Svc", Utils.FormatFileName(request.ActivationId) + ".release");
            File.WriteAllText(filePath, ReleaseContent(license));
            return new Dto.DeactivateOfflineResponse { FilePath = filePath };
        }

        public Dto.GetLicenseReleaseContentResponse GetLicenseReleaseContent(Dto.GetLicenseReleaseContentRequest request)
        {
            // Builds release content without removing anything; RevokeId is matched against the
            // activation ids in the licence file.
            return new Dto.GetLicenseReleaseContentResponse { LicenseReleaseContent = ReleaseContent(FindLicense(request.RevokeId)) };
        }

        public Dto.ActivatePreviewResponse ProductKeyPreviewDetails(Dto.ActivatePreviewRequest request)
        {
            // The body sends productKey, BaseProductName and BaseProductVersion; the returned
            // object is filled straight from the API's JSON.
            var preview = CallSwmApi<Dto.ActivatePreviewResponse>("preview", new { productKey = request.ProductKey, request.BaseProductName, request.BaseProductVersion }, request);
            preview.ProductKey = request.ProductKey;
            return preview;
        }

        public Dto.ConnectionStatusResponse GetConnectionStatus(Dto.ProxyCredentials proxyDetails)
        {
            // A null body makes CallSwmApi send a GET with no content. Every failure throws, so
            // the only status ever returned is 200.
            CallSwmApi<object>("status", null, proxyDetails);
            return new Dto.ConnectionStatusResponse { ConnectionStatus = (int)HttpStatusCode.OK };
        }

        public void BatchSaveOnlineLicensingOptions(Dto.SaveConnectionOptionsRequest request)
        {
            InStore(() =>
            {
                // Select is deferred, so each option is converted as SaveConnectionOptions
                // enumerates it.
                _dataAccess.SaveConnectionOptions(request.ConnectionOptionData.Select(o => new ConnectionOptionData { Guid = o.Guid, IsCurrent = o.IsCurrent, ConnectionData = o.ConnectionData }));
                return true;
            });
        }

        public IEnumerable<Dto.ConnectionOption> GetOnlineLicensingOptions(Dto.GetConnectionOptionRequest request)
        {
            // With IsCurrent false every stored option is returned; with it true only current
            // ones.
            return InStore(() => _dataAccess.GetConnectionOptions()).Where(o => !request.IsCurrent || o.IsCurrent).Select(o =>
            {
                var option = ReadConnectionOption(o.ConnectionData);
                // A Guid inside the JSON wins; the stored Guid is used only when the JSON has
                // none. IsCurrent always comes from the store.
                option.Guid = option.Guid ?? o.Guid;
                option.IsCurrent = o.IsCurrent;
                return option;
            }).ToList();
        }

        /// <summary>A licensing environment as its publisher sends it: the JSON of OnlineConnectionOption.</summary>
        public Dto.ConnectionOption ReadConnectionOption(byte[] sourceMessage)
        {
            // Malformed JSON throws. The literal JSON null gives an empty option, so all three
            // fields come back null.
            var option = JsonConvert.DeserializeObject<OnlineConnectionOption>(Encoding.UTF8.GetString(sourceMessage)) ?? new OnlineConnectionOption();
            return new Dto.ConnectionOption { DisplayName = option.DisplayName, Guid = option.Guid, LicPortalUrl = option.LicensePortalUrl };
        }

        private T InStore<T>(Func<T> action)
        {
            // OpenDb runs before the try, so if opening fails CloseDb is not called.
            _dataAccess.OpenDb();
            try
            {
                return action();
            }
            finally
            {
                // The finally closes the database even when the delegate throws, and results are
                // used only after it has closed.
                _dataAccess.CloseDb();
            }
        }

        private ProxyDataAccess OpenProxyStore()
        {
            // NullLoggerFactory makes the proxy store log nothing.
            var store = new ProxyDataAccess(NullLoggerFactory.Instance, _appSettings);
            store.OpenProxySetting();
            return store;
        }

        private static T Details<T>(FeatureLicenses record) where T : Dto.ActiveLicenseDetails, new()
        {
            // Timestamps are written as invariant-culture strings, so an unset ExpiredOn shows as
            // "0"; ProductKey carries the stored partial key.
            return new T
            {
                ActivationId = record.ActivationId, ActivatedOn = record.ActivatedOn.ToString(CultureInfo.InvariantCulture), ActivationMethod = record.LicensingMethod,
                AomsOrderNumber = record.AomsOrderNumber, ExpiredOn = record.ExpiredOn.ToString(CultureInfo.InvariantCulture), ProductKey = record.ProductKeyPartial,
                RequestorId = record.RequestorId, SKU = record.Sku, SwmEnvironmentId = record.EnvironmentId
            };
        }

        /// <summary>
        /// Sends a request to the SWM API of the current licensing environment, through the stored
        /// proxy. No environment, or no answer, ends in ApiConnectionException.
        /// </summary>
        private T CallSwmApi<T>(string operation, object body, Dto.ProxyCredentials credentials)
        {
            // The first current option in store order is used; if none is current, environment is
            // null and the check below throws.
            var environment = InStore(() => _dataAccess.GetConnectionOptions()).Where(o => o.IsCurrent)
                .Select(o => JsonConvert.DeserializeObject<OnlineConnectionOption>(Encoding.UTF8.GetString(o.ConnectionData))).FirstOrDefault();
            if (string.IsNullOrEmpty(environment?.ApiUrl))
            {
                throw new Clc.ApiConnectionException(new ClcMessage((int)Codes.CLC_SWMAPI_UNAVAILABLE, Resource.CLC_API_CONNECTION_FAILED_ERROR));
            }
            try
            {
                // A trailing slash is trimmed first, so base "api/" with operation "preview" gives
                // "api/preview" with a single slash.
                var request = (HttpWebRequest)WebRequest.Create(environment.ApiUrl.TrimEnd('/') + "/" + operation);
                request.Method = body == null ? "GET" : "POST";
                // The timeout is 15000 ms, 15 seconds.
                request.Timeout = 15000;
                // A missing credential sends an empty Authorization header rather than leaving the
                // header out.
                request.Headers["Authorization"] = environment.ApiCredential ?? string.Empty;
                var proxy = GetProxyDetails();
                // Only a manual proxy with a host overrides the request's default proxy.
                if (proxy.IsManual && !string.IsNullOrEmpty(proxy.ProxyHostUrl))
                {
                    // Host and port are joined with a colon, so host "proxy" and port 8080 give
                    // "proxy:8080".
                    request.Proxy = new WebProxy(proxy.ProxyHostUrl + ":" + proxy.ProxyPortNo);
                    // Credentials are attached only when a user name is given; a null password
                    // becomes an empty string.
                    if (!string.IsNullOrEmpty(credentials?.UserName))
                        request.Proxy.Credentials = new NetworkCredential(credentials.UserName, Encoding.UTF8.GetString(credentials.Password ?? Array.Empty<byte>()));
                }
                if (body != null)
                {
                    // The operation's body is wrapped together with the environment id, as {
                    // environmentId, request }.
                    var content = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(new { environmentId = environment.EnvironmentId, request = body }));
                    request.ContentType = "application/json";
                    using (var stream = request.GetRequestStream())
                        stream.Write(content, 0, content.Length);
                }
                // The response text is deserialized into T; callers that pass object ignore the
                // result.
                using (var response = (HttpWebResponse)request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                    return JsonConvert.DeserializeObject<T>(reader.ReadToEnd());
            }
            catch (WebException ex) when (ex.Response is HttpWebResponse http)
            {
                // The server answered with an error status: the code and description go into the
                // message, so a 404 reports 404 and its text.
                throw new Clc.ApiConnectionException(new ClcMessage((int)Codes.CLC_SWMAPI_UNAVAILABLE, string.Format(Resource.CLC_API_HTTP_ERROR, (int)http.StatusCode, http.StatusDescription)));
            }
            catch (WebException ex)
            {
                // Without a response (timeout, name lookup failure, refused connection) the
                // no-internet code is used. Exceptions other than WebException, such as JSON
                // errors, pass through unwrapped.
                throw new Clc.ApiConnectionException(new ClcMessage((int)Codes.CLC_NO_INTERNET_ERROR, string.Format(Resource.CLC_NO_INTERNET_ERROR, ex.Message)));
            }
        }

        /// <summary>
        /// Adds the licence line to the licence file (unless its hash is there already) and records
        /// the activation in the store.
        /// </summary>
        private Dto.ActivateResponsev4 InstallLicense(Licenses licenses, LicensingMethods method)
        {
            var license = licenses.License;
            // The licence is decoded first; the decoded feature name and version drive the feature
            // lookup and the response.
            var code = ReadLicense(license.LicenseString);
            var line = license.LicenseString;
            // ReadLicenseHash takes its argument by reference, so a copy is passed to keep
            // LicenseString unchanged.
            var hash = ReadLicenseHash(ref line);
            // Only the file is checked for an existing hash. The store record below is added
            // either way, so installing the same licence twice adds two records.
            if (!ReadLicenseFile().Any(l => l.Hash == hash))
                File.AppendAllText(DbPath, license.LicenseString + Environment.NewLine);
            // A licence for an unknown feature is still stored, with an empty FeatureId, and
            // reports IsStackable false.
            var feature = InStore(() => _dataAccess.GetAllFeatures()).FirstOrDefault(f => f.Name == code.feature_name && f.Version == code.feature_version);
            var expiry = Utils.GetExpiryFromCodeT(code);
            InStore(() =>
            {
                _dataAccess.AddFeatureLicense(new FeatureLicenses
                {
                    FeatureId = feature?.FeatureId ?? string.Empty, BaseProductName = license.BaseProductName, BaseProductVersion = license.BaseProductVersion,
                    BaseProductDisplayName = license.BaseProductDisplayName, License = license.LicenseString, ActivationId = license.ActivationId, ActivationSource = license.Type,
                    LicenseStatus = LicenseStatus.Licensed, ActivatedOn = CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow),
                    ExpiredOn = expiry == DateTime.MaxValue ? 0 : CLCHelper.ConvertToUnixTimestamp(expiry), LicenseTime = license.LicenseTime.ToString(CultureInfo.InvariantCulture),
                    Sku = license.Sku, ProductKeyPartial = license.ProductKey, LicensingMethod = method.ToString()
                });
                return true;
            });
            // Set only after both the file and the store were updated, so it stays unset when
            // either step throws.
            _isInstallingLicense = true;
            var response = new Dto.ActivateResponsev4();
            response.Response.Add(new Dto.Responsev4 { FeatureName = code.feature_name, FeatureVersion = code.feature_version, IsStackable = feature?.IsStackableLicense ?? false });
            return response;
        }

        private LicenseAttribute FindLicense(string activationId)
        {
            // The first line whose activation id matches is used; no match gives the
            // invalid-revocation-ticket error.
            var license = InStore(() => ReadLicenseFile()).FirstOrDefault(l => l.Aid == activationId);
            if (license == null)
            {
                throw new Clc.LicenseRevocationException(new ClcMessage((int)Codes.CLC_INVALID_REVOCATIONTICKET, Resource.CLC_DEACTIVATE_LICENSE_RECORD_NOT_FOUND));
            }
            return license;
        }

        /// <summary>Takes the licence line out of the licence file and marks its activation uninstalled.</summary>
        private void RemoveLicense(LicenseAttribute license)
        {
            try
            {
                // Every line exactly equal to the licence string is dropped, duplicates included.
                // Only IOException is wrapped; UnauthorizedAccessException does not derive from it
                // and passes through.
                File.WriteAllLines(DbPath, File.ReadAllLines(DbPath).Where(l => l != license.LicenseString));
            }
            catch (IOException ex)
            {
                throw new Clc.LicenseRevocationException(new ClcMessage((int)Codes.CLC_ACCESS_DENIED_CREATE_LICENSE_RELEASE_FILE, Resource.CLC_DEACTIVATE_INTERNAL_ERROR + " " + ex.Message));
            }
            // The store record is marked deactivated only after the file rewrite succeeded,
            // stamped with the current time.
            InStore(() => _dataAccess.DeactivateFeatureLicense(license.Aid, CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow)));
        }

        private static string ReleaseContent(LicenseAttribute license)
        {
            // The release content carries the licence hash in the LicenseString field, not the
            // licence itself, with Type "RELEASE.RMS".
            return new Licenses { License = new License { ActivationId = license.Aid, LicenseString = license.Hash, Type = "RELEASE.RMS" } }.ToJson();
        }
    }
}
