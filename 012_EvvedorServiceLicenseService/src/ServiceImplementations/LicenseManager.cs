/*
 * Exposes the licensing operations of the per-session service, each as a thin wrapper around the
 * RmsLib worker. Every operation logs its start and checks the caller's header outside the try. It
 * then validates any request fields with the shared length and key checks, calls the worker, and
 * maps known exception types to their handlers. A finally block logs the end and calls
 * Dispose(true), and many worker calls are bracketed by InitializeRms and CleanupRmsResource.
 * Activation, deactivation and grace calls clear the IsLicensed and GetFeatureInfo cache tables,
 * while those two queries read the tables first and reach the worker under the static lock only on
 * a miss.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Caching;
using System.ServiceModel;
using Newtonsoft.Json;
using Evvedor.Common.Dto.Common.Exceptions;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Common.Logging;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.Properties;
using Evvedor.Service.LicenseService.Common;
using Evvedor.Service.RmsLicenseManager;
using Evvedor.Service.Root;

namespace Evvedor.Service.LicenseService.ServiceImplementations
{
    public partial class LicenseManager
    {
        /// <summary>
        /// ActivateLicense method performs the license activation from AdaptX License Server.
        /// </summary>
        /// <param name="request">ActivateRequest parameter contains parameter for product key, proxy server details, feature version details</param>
        /// <returns>ActivateResponse</returns>
        /// <remarks>This require 40 parameters. 36 for product key, 3 parameters for feature like name, description and version and 1 parameter for Proxy URL.</remarks>
        public ActivateResponsev4 ActivateLicense(ActivateRequest request)
        {
            // Header authorization runs before the try block, so anything it throws bypasses the
            // handlers and the finally block below.
            LogWriter.MethodLog("CLCLicenseManager.Activate");
            AuthorizeHeader();

            // Default response returned when a handler below returns instead of rethrowing; it is
            // replaced only when the worker call completes.
            ActivateResponsev4 response = new ActivateResponsev4();
            try
            {
                // Runs first inside the try, before any validation, so the finally block's cleanup
                // follows it even when validation fails.
                _licenseManager.InitializeRms();

                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    // A null request is reported as a missing parameter named "Empty Request"
                    // rather than causing a null dereference further down.
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Validate ProductKey - if missing or invalid raise error.
                if (string.IsNullOrWhiteSpace(request.ProductKey))
                {
                    throw Error.ApiParameterMissing("ProductKey");
                }
                else
                {
                    // The key must be 36 characters after trimming and free of the listed
                    // punctuation; whitespace-only keys are caught as missing first, so
                    // IsProductKeyValid never sees null.
                    if (!IsProductKeyValid(productKey: request.ProductKey))
                        throw Error.ApiParameterInvalid("ProductKey");
                }

                // NOTE: FeatureName/FeatureVersion of WARNING
                bool isFeatureEmpty = string.IsNullOrWhiteSpace(request.FeatureName);
                // Emptiness is captured before the length checks, which accept blank optional
                // values, so the pair rule below works on the caller's original input.
                bool isVersionEmpty = string.IsNullOrWhiteSpace(request.FeatureVersion);

                // Constraints for the input fields: FeatureName, FeatureVersion, UserName, Password
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: false);
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: false);
                // UserName is optional and capped at 255 trimmed characters; Password is checked
                // inline against its raw length of 500.
                ValidateParamLength("UserName", request.UserName, mandatory: false);
                if (request.Password != null && request.Password.Length > 500)
                    RaiseError("Password", 255);

                // NOTE: A requirement said that if 1 was empty then both should be considered as empty.
                if ((!isFeatureEmpty && isVersionEmpty) || (isFeatureEmpty && !isVersionEmpty))
                {
                    // Exactly one of name and version was supplied, so both are blanked and the
                    // worker sees an activation without a feature; e.g. name "X" with version "  "
                    // becomes name "" and version "".
                    request.FeatureName = string.Empty;
                    request.FeatureVersion = string.Empty;

                    LogWriter.Warning("CLCLicenseManager.Activate", Resource.LOG_EMPTY_FEATURE_NAMEORVERSION);
                }

                // The response comes entirely from the worker; the cache is cleared only after it
                // returns, so a failed activation leaves cached statuses in place.
                response = _licenseManager.ActivateLicense(request);
                // Passing nulls drops both whole cache tables, so the next IsLicensed and
                // GetFeatureInfo calls query the worker again for every feature.
                ResetCache(null, null);
            }
            catch (InvalidInputException exception)
            {
                // Each known exception type goes to its own handler with this method's log source;
                // catch order matters only for types derived from one another, and the final
                // Exception catch takes anything else.
                HandleInvalidInputException(exception, "CLCLicenseManager.Activate");
            }
            catch (SystemIdReadException exception)
            {
                HandleSystemIdReadException(exception, "CLCLicenseManager.Activate");
            }
            catch (ApiConnectionException exception)
            {
                HandleApiConnectionException(exception, "CLCLicenseManager.Activate");
            }
            catch (ActivateLicenseException exception)
            {
                HandleActivateLicenseException(exception, "CLCLicenseManager.Activate");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.Activate");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.Activate");
            }
            finally
            {
                // Cleanup, the end log and Dispose(true) run on success, on handled errors and on
                // early returns alike.
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.Activate", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// ActivateLicense method performs the license activation from AdaptX License Server for grace after full deactivation.
        /// </summary>
        /// <param name="request">StartGraceRequest parameter contains parameter for feature name and feature version</param>
        /// <returns>StartGraceResponse</returns>
        public StartGraceResponse StartGraceLicense(StartGraceRequest request)
        {
            // Validation comes before InitializeRms here, unlike ActivateLicense, so a validation
            // error skips initialization while the finally block still calls CleanupRmsResource.
            LogWriter.MethodLog("CLCLicenseManager.Activate.Grace");
            AuthorizeHeader();

            StartGraceResponse response = new StartGraceResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Constraints for the input fields: FeatureName, FeatureVersion
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: true);
                // Both name and version are mandatory: blank values raise ApiParameterMissing, and
                // more than 24 or 11 trimmed characters raise ApiParameterInvalid.
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: true);

                _licenseManager.InitializeRms();

                response = _licenseManager.StartGraceLicense(request);
                // Clears only this feature's entries from the IsLicensed and GetFeatureInfo
                // tables; other features keep their cached values until the 60-minute expiry.
                ResetCache(request.FeatureName, request.FeatureVersion);
            }
            catch (ApiConnectionException exception)
            {
                HandleApiConnectionException(exception, "CLCLicenseManager.Activate.Grace");
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.Activate.Grace");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.Activate.Grace");
            }
            catch (SystemIdReadException exception)
            {
                HandleSystemIdReadException(exception, "CLCLicenseManager.Activate.Grace");
            }
            catch (ActivateLicenseException exception)
            {
                HandleActivateLicenseException(exception, "CLCLicenseManager.Activate.Grace");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.Activate.Grace");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.Activate.Grace", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// ActivateLicenseOffline method performs the license activation from AdaptX License Server for offline methods.
        /// </summary>
        /// <param name="request">ActivateOfflineRequest parameter contains parameter for activation content from production and feature version details</param>
        /// <returns>ActivateResponse</returns>
        public ActivateResponsev4 ActivateLicenseOffline(ActivateOfflineRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.Activate.Offline");
            AuthorizeHeader();

            ActivateResponsev4 response = new ActivateResponsev4();
            try
            {
                _licenseManager.InitializeRms();

                // Offline activation takes no product key; the activation content is the one
                // mandatory field and is reported missing under the name ActivateRequest.
                if (string.IsNullOrWhiteSpace(request.ActivationContent))
                {
                    throw Error.ApiParameterMissing("ActivateRequest");
                }

                // NOTE: FeatureName/FeatureVersion of WARNING
                bool isFeatureEmpty = string.IsNullOrWhiteSpace(request.FeatureName);
                bool isVersionEmpty = string.IsNullOrWhiteSpace(request.FeatureVersion);

                // Constraints for the input fields: FeatureName, FeatureVersion
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: false);
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: false);

                // NOTE: A requirement said that if 1 was empty then both should be considered as empty.
                if ((!isFeatureEmpty && isVersionEmpty) || (isFeatureEmpty && !isVersionEmpty))
                {
                    // Same pair rule as online activation: if one of name and version is blank,
                    // both are blanked and a warning is logged.
                    request.FeatureName = string.Empty;
                    request.FeatureVersion = string.Empty;

                    LogWriter.Warning("CLCLicenseManager.Activate.Offline", Resource.LOG_EMPTY_FEATURE_NAMEORVERSION);
                }

                response = _licenseManager.ActivateLicenseOffline(request);
                // A successful offline activation also drops both cache tables whole.
                ResetCache(null, null);
            }
            catch (InvalidInputException exception)
            {
                // Fewer exception types are mapped than in online activation; connection and
                // system-ID exceptions reach the general Exception handler.
                HandleInvalidInputException(exception, "CLCLicenseManager.Activate.Offline");
            }
            catch (ActivateLicenseException exception)
            {
                HandleActivateLicenseException(exception, "CLCLicenseManager.Activate.Offline");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.Activate.Offline");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.Activate.Offline");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.Activate.Offline", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// DeactivateLicense method performs the license deactivation from AdaptX License Server.
        /// </summary>
        /// <param name="request">DeactivateRequest parameter contains parameter for Activation ID and Proxy Server details</param>
        /// <returns>DeactivateResponse</returns>
        public DeactivateResponse DeactivateLicense(DeactivateRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager_DeactivateLicense");
            AuthorizeHeader();

            DeactivateResponse response = new DeactivateResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // ActivationId is mandatory and capped at 36 trimmed characters; all field checks
                // finish before InitializeRms.
                ValidateParamLength("ActivationId", request.ActivationId, mandatory: true);
                ValidateParamLength("UserName", request.UserName, mandatory: false);
                if (request.Password != null && request.Password.Length > 500)
                    RaiseError("Password", 255);

                _licenseManager.InitializeRms();

                response = _licenseManager.DeactivateLicense(request);
                // Called with nulls, so both tables are dropped whole rather than one feature's
                // entries.
                ResetCache(null, null);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager_DeactivateLicense");
            }
            catch (LicenseRevocationException exception)
            {
                // LicenseRevocationException is mapped on this path and on
                // DeactivateOfflineApplyPermission only.
                HandleLicenseRevocationException(exception, "CLCLicenseManager_DeactivateLicense");
            }
            catch (ApiConnectionException exception)
            {
                HandleApiConnectionException(exception, "CLCLicenseManager_DeactivateLicense");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager_DeactivateLicense");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager_DeactivateLicense");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager_DeactivateLicense", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetAllLicenses method returns installed licenses based on Activation ID.
        /// </summary>
        /// <returns>Enumerable of LicenseListItem</returns>
        public IEnumerable<LicenseListItem> GetAllLicenses()
        {
            LogWriter.MethodLog("CLCLicenseManager.GetAllLicenses");
            AuthorizeHeader();

            // Stays null when a handler returns after an error, so callers can receive null rather
            // than an empty list.
            IEnumerable<LicenseListItem> response = null;
            try
            {
                _licenseManager.InitializeRms();

                // Each worker item is converted with RmsLib.ToContract<LicenseListItem>, and
                // ToList forces the conversion inside the try, before CleanupRmsResource runs, so
                // conversion errors reach the handlers.
                response = _licenseManager.GetAllLicenses().Select(RmsLib.ToContract<LicenseListItem>).ToList();
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetAllLicenses");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetAllLicenses");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetAllLicenses");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.GetAllLicenses", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetAllLicensesDetails method returns detail installed licenses based on Activation ID.
        /// </summary>
        /// <returns>Enumerable of LicenseDetails</returns>
        public IEnumerable<LicenseDetails> GetAllLicenseDetails()
        {
            LogWriter.MethodLog("CLCLicenseManager.GetAllLicenseDetails");
            AuthorizeHeader();

            IEnumerable<LicenseDetails> response = null;
            try
            {
                _licenseManager.InitializeRms();

                // The worker's result is returned without materializing it, unlike GetAllLicenses.
                response = _licenseManager.GetAllLicenseDetails();
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetAllLicenseDetails");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetAllLicenseDetails");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetAllLicenseDetails");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.GetAllLicenseDetails", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// ReadLicenseHistory method reads the license history from AdaptX license server.
        /// </summary>
        /// <returns>Enumerable of LicenseHistory</returns>
        public IEnumerable<LicenseHistory> ReadLicenseHistory()
        {
            LogWriter.MethodLog("CLCLicenseManager.ReadLicenseHistory");
            AuthorizeHeader();

            IEnumerable<LicenseHistory> response = null;
            try
            {
                // History is read without InitializeRms or CleanupRmsResource around the call.
                response = _licenseManager.ReadLicenseHistory();
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.ReadLicenseHistory");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.ReadLicenseHistory");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.ReadLicenseHistory");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.ReadLicenseHistory", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetConnectionStatus method returns the connection status between client machine and AdaptX license server. OK or FAILED
        /// </summary>
        /// <param name="proxyDetails">ProxyDetails parameter contains proxy details</param>
        /// <returns>ConnectionStatus</returns>
        public ConnectionStatusResponse GetConnectionStatus(ProxyCredentials proxyDetails)
        {
            LogWriter.MethodLog("CLCLicenseManager.GetConnectionStatus");
            AuthorizeHeader();

            ConnectionStatusResponse response = new ConnectionStatusResponse();
            try
            {
                // Proxy details are optional: with null, no field is checked and null is passed to
                // the worker as is.
                if (proxyDetails != null)
                {
                    ValidateParamLength("UserName", proxyDetails.UserName, mandatory: false);
                    if (proxyDetails.Password != null && proxyDetails.Password.Length > 500)
                        RaiseError("Password", 255);
                }

                // This call also runs without the InitializeRms and CleanupRmsResource pair.
                response = _licenseManager.GetConnectionStatus(proxyDetails);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.GetConnectionStatus");
            }
            catch (ApiConnectionException exception)
            {
                HandleApiConnectionException(exception, "CLCLicenseManager.GetConnectionStatus");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetConnectionStatus");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetConnectionStatus");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetConnectionStatus");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.GetConnectionStatus", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetSystemId method reads the system ID of client machine.
        /// </summary>
        /// <returns>ReadSystemIdResponse</returns>
        public ReadSystemIdResponse GetSystemId()
        {
            LogWriter.MethodLog("CLCLicenseManager.GetSystemId");
            AuthorizeHeader();

            ReadSystemIdResponse response = new ReadSystemIdResponse();
            try
            {
                _licenseManager.InitializeRms();

                response = _licenseManager.GetSystemId();
            }
            catch (SystemIdReadException exception)
            {
                // System-ID read failures get their own handler here, as they do in
                // ActivateLicense and StartGraceLicense.
                HandleSystemIdReadException(exception, "CLCLicenseManager.GetSystemId");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetSystemId");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetSystemId");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetSystemId");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.GetSystemId", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetGraceLicenseDetails method returns grace licenses details.
        /// </summary>
        /// <returns>Enumerable of GraceLicenseDetails</returns>
        public IEnumerable<GraceLicenseDetails> GetGraceLicenseDetails()
        {
            LogWriter.MethodLog("CLCLicenseManager.GetGraceDetails");
            AuthorizeHeader();

            // Null on handled errors, as with the other list queries.
            IEnumerable<GraceLicenseDetails> response = null;
            try
            {
                _licenseManager.InitializeRms();
                response = _licenseManager.GetGraceLicenseDetails();
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetGraceDetails");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetGraceDetails");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetGraceDetails");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.GetGraceDetails", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// IsLicensed method is used to check the license of a feature.
        /// </summary>
        /// <param name="request">License Status Request details</param>
        /// <returns>License Status Response</returns>
        public LicenseStatusResponse IsLicensed(LicenseStatusRequest request)
        {
            // Status check with a cache in front of the worker: a lock-free read, then a locked
            // re-read, then one worker call whose status is stored for 60 minutes.
            LogWriter.MethodLog("CLCLicenseManager.IsLicensed");
            // Called with authorizationIsRequired set to false, as are RegisterFeature,
            // UnregisterFeature and GetFeatureInfo; the administrative operations use the default.
            AuthorizeHeader(authorizationIsRequired: false);

            var response = new LicenseStatusResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Log Request
                LogWriter.Trace("CLCLicenseManager.IsLicensed", "Input object: /n{0}", JsonConvert.SerializeObject(request, Formatting.Indented));

                // Constraints for the input fields: FeatureName, FeatureVersion
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: true);
                // Name and version are both required because they form the "Name Version" cache
                // key; e.g. Reports and 2.1 give "Reports 2.1".
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: true);

                // WORKAROUND: AdaptX busy processing IsLicensed. Sometimes it's trigerred more than once from multiple caller accross different ASP.net MVC AppDomain.
                const string cacheKey = "{B2E7B396-8D6F-40D0-87A4-880387EC1709}";
                bool isInCache;
                // First read is taken without the lock: a hit logs and returns the cached int
                // status, and that return still passes through the finally block.
                response.LicenseStatus = ReadFromCache<int>
                (
                    feature: new Feature
                    {
                        Name = request.FeatureName,
                        Version = request.FeatureVersion
                    },
                    cacheKey: cacheKey,
                    isExist: out isInCache
                );
                if (isInCache)
                {
                    LogStatus(response.LicenseStatus, request.FeatureName, request.FeatureVersion);
                    return response;
                }

                // On a miss, callers for any feature queue on the static lock, so at most one
                // worker IsLicensed call from this class runs at a time in the process.
                lock (LockObject)
                {
                    // NOTE: This request might be a bottleneck since it could be potentially called 4-5 times by different caller (BOL + Tablet) via multiple route (ReadClient + ReadComplete + ...)

                    // NOTE: Re-read the cache. Did you get anything? This is a race condition, if not go ahead.
                    response.LicenseStatus = ReadFromCache<int>
                    (
                        feature: new Feature
                        {
                            Name = request.FeatureName,
                            Version = request.FeatureVersion
                        },
                        cacheKey: cacheKey,
                        isExist: out isInCache
                    );
                    // Re-read inside the lock: a caller that waited finds the status the previous
                    // holder just stored and returns it without another worker call; this path
                    // does not log the status.
                    if (isInCache)
                    {
                        return response;
                    }

                    _licenseManager.InitializeRms();
                    // The whole response object is replaced by the worker's, but only its
                    // LicenseStatus is cached, so other response fields are not served on later
                    // hits.
                    response = _licenseManager.IsLicensed(request);
                    _licenseManager.CleanupRmsResource();

                    // Stored under the same key and "Name Version" form the reads use, so later
                    // calls for this feature hit the cache until it expires or an activation,
                    // deactivation or grace call clears it.
                    StoreOnCache<int>(
                        feature: new Feature
                        {
                            Name = request.FeatureName,
                            Version = request.FeatureVersion
                        },
                        cacheKey: cacheKey,
                        value: response.LicenseStatus
                    );
                    // Logged after a fresh worker call; status 1 is labeled licensed and anything
                    // else not licensed.
                    LogStatus(response.LicenseStatus, request.FeatureName, request.FeatureVersion);
                }
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.IsLicensed");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.IsLicensed");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.IsLicensed");
            }
            catch (Exception exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.IsLicensed");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.IsLicensed", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// RegisterFeature method is used to perform the feature registration.
        /// </summary>
        /// <param name="request">Feature Register Request</param>
        /// <returns>Feature Register response</returns>
        public FeatureRegisterResponse RegisterFeature(FeatureRegisterRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.RegisterFeature");
            AuthorizeHeader(authorizationIsRequired: false);

            FeatureRegisterResponse response = new FeatureRegisterResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Constraints for the input fields: BaseProductName, BaseProductVersion, FeatureName, FeatureVersion, ProductDisplayName, featureLicense
                // 1) Base Product Name/Version for backward compatibility purpose
                if(!IsCurrentAssemblyHigher)
                {

                    // Base product name and version are required only when IsCurrentAssemblyHigher
                    // is false; otherwise they are not checked at all, not even for length.
                    ValidateParamLength("BaseProductName", request.BaseProductName, mandatory: true);
                    ValidateParamLength("BaseProductVersion", request.BaseProductVersion, mandatory: true);
                }
                // 2) Feature Name and Version
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: true);
                // Feature name and version are required; the display name (40) and the grace
                // license text (700, under the featureLicense key) are optional and only
                // length-checked.
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: true);
                // 3) Not accounted in EvveDor 1
                ValidateParamLength("ProductDisplayName", request.ProductDisplayName, mandatory: false);
                // 4) Grace License
                ValidateParamLength("featureLicense", request.GraceLicense, mandatory: false);

                // Validation finishes before InitializeRms, and registration clears no cache
                // entries.
                _licenseManager.InitializeRms();
                response = _licenseManager.RegisterFeature(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.RegisterFeature");
            }
            catch (RegisterFeatureException exception)
            {
                HandleRegisterFeatureException(exception, "CLCLicenseManager.RegisterFeature");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.RegisterFeature");
            }
            catch (UnexpectedTechnicalException exception)
            {
                // This handler receives the exception message as its source argument instead of
                // the method name.
                HandleUnexpectedException(exception, exception.Message);
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.RegisterFeature");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.RegisterFeature", isStarting: false);
                Dispose(true);
            }

            return response;
        }
        /// <summary>
        /// UnregisterFeature method is used to perform the unregistration of feature.
        /// </summary>
        /// <param name="request">Feature Unregister Request</param>
        /// <returns>Feature Unregister Response</returns>
        public FeatureUnregisterResponse UnregisterFeature(FeatureUnregisterRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.UnRegisterFeature");
            AuthorizeHeader(authorizationIsRequired: false);

            FeatureUnregisterResponse response = new FeatureUnregisterResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Constraints for the input fields: BaseProductName, BaseProductVersion, FeatureName, FeatureVersion
                if (!IsCurrentAssemblyHigher)
                {
                    // Same conditional base-product rule as RegisterFeature, followed by mandatory
                    // feature name and version.
                    ValidateParamLength("BaseProductName", request.BaseProductName, mandatory: true);
                    ValidateParamLength("BaseProductVersion", request.BaseProductVersion, mandatory: true);
                }
                ValidateParamLength("FeatureName", request.FeatureName, mandatory: true);
                ValidateParamLength("FeatureVersion", request.FeatureVersion, mandatory: true);

                // Unregistration runs without the InitializeRms and CleanupRmsResource pair and
                // clears no cache entries, so cached statuses for the feature remain until they
                // expire or another call resets them.
                response = _licenseManager.UnregisterFeature(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.UnRegisterFeature");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.UnRegisterFeature");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, exception.Message);
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.UnRegisterFeature");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.UnRegisterFeature", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// OfflineApplyPermission method reads permission ticket for deactivation.
        /// </summary>
        /// <param name="request">Deactivate offline request data details</param>
        /// <returns>Deactivate Offline Response contains trust content</returns>
        public DeactivateOfflineResponse DeactivateOfflineApplyPermission(DeactivateOfflineRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.DeactivateOfflineApplyPermission");
            AuthorizeHeader();

            DeactivateOfflineResponse response = new DeactivateOfflineResponse();
            try
            {
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // BaseProductName is mandatory here whatever IsCurrentAssemblyHigher says; the
                // deactivation content is length-checked under the PermissionTicket limit of 15000
                // trimmed characters.
                ValidateParamLength("BaseProductName", request.BaseProductName, mandatory: true);
                ValidateParamLength("ActivationId", request.ActivationId, mandatory: true);
                ValidateParamLength("PermissionTicket", request.DeactivationContent, mandatory: true);

                _licenseManager.InitializeRms();

                response = _licenseManager.DeactivateOfflineApplyPermission(request);
                // Feature name and version come from the request unvalidated; if either is blank
                // ResetCache drops both tables whole, otherwise it removes just that feature's
                // entries.
                ResetCache(request.FeatureName, request.FeatureVersion);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.DeactivateOfflineApplyPermission");
            }
            catch (LicenseRevocationException exception)
            {
                HandleLicenseRevocationException(exception, "CLCLicenseManager.DeactivateOfflineApplyPermission");
            }
            catch (LicenseReadException exception)
            {
                // Read and validation exceptions from the worker each have a handler on this path
                // only.
                HandleLicenseReadException(exception, "CLCLicenseManager.DeactivateOfflineApplyPermission");
            }
            catch (LicenseValidationException exception)
            {
                HandleLicenseValidationException(exception, "CLCLicenseManager.DeactivateOfflineApplyPermission");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.DeactivateOfflineApplyPermission");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, exception.Message);
            }
            catch (Exception exception)
            {
                HandleUnexpectedException(exception, 206.ToString());
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.DeactivateOfflineApplyPermission", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetProxyDetails method retreives proxy server details.
        /// </summary>
        /// <returns>Proxy Server Details</returns>
        public ProxySettingResponse GetProxyDetails()
        {
            LogWriter.MethodLog("CLCLicenseManager.GetProxyDetail");
            AuthorizeHeader();

            ProxySettingResponse response = new ProxySettingResponse();
            try
            {
                // Reads proxy settings without validation and without the InitializeRms pair.
                response = _licenseManager.GetProxyDetails();
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetProxyDetail");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, exception.Message);
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetProxyDetail");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.GetProxyDetail", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// SetProxyDetails method performs proxy setting.
        /// </summary>
        /// <returns>Result Of Proxy Setting</returns>
        public ProxySettingResponse SetProxyDetails(ProxySettingRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.SetProxyDetails");
            AuthorizeHeader();

            ProxySettingResponse response = new ProxySettingResponse();
            try
            {
                // The host URL is mandatory only when IsManual is true; host and port are both
                // capped at 255 trimmed characters, and a blank port is accepted.
                ValidateParamLength("ProxyHostUrl", request.ProxyHostUrl, mandatory: request.IsManual);
                ValidateParamLength("ProxyPortNo", request.ProxyPortNo, mandatory: false);

                response = _licenseManager.SetProxyDetails(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetProxyDetails");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetProxyDetails");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetProxyDetails");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetProxyDetails");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.SetProxyDetails", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetMachine method reads the machine tag.
        /// </summary>
        /// <returns></returns>
        public GetMachineTagResponse GetMachineTag(GetMachineTagRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.GetMachineTag");
            AuthorizeHeader();

            GetMachineTagResponse response = new GetMachineTagResponse();
            try
            {
                // Only the proxy credentials are checked; the tag request has no mandatory field
                // here.
                ValidateParamLength("UserName", request.UserName, mandatory: false);
                if (request.Password != null && request.Password.Length > 500)
                    RaiseError("Password", 255);

                _licenseManager.InitializeRms();
                response = _licenseManager.GetMachineTag(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.GetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetMachineTag");
            }
            catch (MachineTagException exception)
            {
                HandleMachineTagException(exception, "CLCLicenseManager.GetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetMachineTag");
            }
            finally
            {
                _licenseManager.CleanupRmsResource();
                LogWriter.MethodLog("CLCLicenseManager.GetMachineTag", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// SetMachineTag method sets machine tag.
        /// </summary>
        /// <param name="request">Machine tag request</param>
        public SetMachineTagResponse SetMachineTag(SetMachineTagRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.SetMachineTag");
            AuthorizeHeader();

            SetMachineTagResponse response = new SetMachineTagResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null || string.IsNullOrEmpty(request.MachineTag))
                {
                    // A null request and an empty tag are both reported as an empty request.
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Printability is checked before length, so a 400-character printable tag fails on
                // length (limit 300), while a short tag with a non-printable character fails as
                // invalid.
                if (!CLCHelper.IsPrintable(request.MachineTag))
                {
                    throw Error.ApiParameterInvalid("MachineTag");
                }

                // Constraints for the input fields: MachineTag, UserName, Password
                ValidateParamLength("MachineTag", request.MachineTag, mandatory: true);
                ValidateParamLength("UserName", request.UserName, mandatory: false);
                if (request.Password != null && request.Password.Length > 500)
                    RaiseError("Password", 255);

                // The machine tag is written without InitializeRms or CleanupRmsResource.
                response = _licenseManager.SetMachineTag(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (MachineTagException exception)
            {
                HandleMachineTagException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetMachineTag");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.SetMachineTag", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// ProductKeyPreviewDetails method performs license preview details.
        /// </summary>
        /// <param name="request">ActivatePreviewRequest parameter contains parameter for product key, proxy server details</param>
        /// <returns>ActivatePreviewResponse</returns>
        public ActivatePreviewResponse ProductKeyPreviewDetails(ActivatePreviewRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.ProductKeyPreviewDetails");
            AuthorizeHeader();

            ActivatePreviewResponse response = new ActivatePreviewResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Validate ProductKey - if missing or invalid raise error.
                if (string.IsNullOrWhiteSpace(request.ProductKey))
                {
                    throw Error.ApiParameterMissing("ProductKey");
                }
                else
                {
                    // Same key rule as ActivateLicense: 36 trimmed characters without the listed
                    // punctuation.
                    if (!IsProductKeyValid(productKey: request.ProductKey))
                        throw Error.ApiParameterInvalid("ProductKey");
                }

                // Constraints for the input fields: Password
                if (request.Password != null && request.Password.Length > 500)
                    RaiseError("Password", 255);

                // Preview skips the feature checks and the InitializeRms pair, and leaves the
                // caches untouched.
                response = _licenseManager.ProductKeyPreviewDetails(request);
            }
            catch (ApiConnectionException exception)
            {
                HandleApiConnectionException(exception, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            catch (ActivateLicenseException exception)
            {
                HandleActivateLicenseException(exception, "CLCLicenseManager.Activate");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            catch (MachineTagException exception)
            {
                HandleMachineTagException(exception, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.ProductKeyPreviewDetails");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.SetMachineTag", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// GetFeatureInfo method Checks the license expiry grace feature... (Required features status)
        /// </summary>
        /// <param name="request">List of features separated by semicolon</param>
        /// <returns>Mulitple Feature info status</returns>
        public IEnumerable<FeatureInfo> GetFeatureInfo(GetFeatureInfoRequest request)
        {
            // Bulk counterpart of IsLicensed: features are answered from the FeatureInfo cache
            // table only when every requested one is present; otherwise the worker is asked about
            // the whole request.
            LogWriter.MethodLog("CLCLicenseManager.GetFeatureInfo");
            AuthorizeHeader(authorizationIsRequired: false);

            // Starts as an empty list so the closing log and the return still work when a handler
            // returns instead of rethrowing.
            IEnumerable<FeatureInfo> response = new List<FeatureInfo>();
            try
            {
                if (request == null || !request.Features.Any())
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Log Request
                LogWriter.Trace("CLCLicenseManager.GetFeatureInfo", "Input object: /n{0}", JsonConvert.SerializeObject(request, Formatting.Indented));

                // Constraints for the input fields: FeatureName, FeatureVersion
                foreach (var feature in request.Features)
                {
                    // Every requested feature needs a non-blank name and version within the
                    // limits, and the first failure aborts the whole request.
                    ValidateParamLength("FeatureName", feature.Name, mandatory: true);
                    ValidateParamLength("FeatureVersion", feature.Version, mandatory: true);
                }

                // WORKAROUND: AdaptX busy processing IsLicensed. Sometimes it's trigerred more than once from multiple caller accross different ASP.net MVC AppDomain.
                const string cacheKey = "{4E3F1AD3-771C-4255-B8C7-41218D2B9487}";
                List<Feature> missingFeatures;
                var lcStatus = ReadFromCache<FeatureInfo>
                (
                    features: request.Features.ToList(),
                    cacheKey: cacheKey,
                    missingFeatures: out missingFeatures
                );
                // A cache hit needs both a result and no missing features; e.g. asking for A 1 and
                // B 2 when only A 1 is cached falls through and re-queries both.
                if
                (
                    (missingFeatures == null || missingFeatures.Count == 0)
                    &&
                    lcStatus != null
                )
                {
                    // This early return leaves through the finally block but skips the result log
                    // after it; values come in the cached dictionary's order.
                    return lcStatus.Select(a => a.Value).ToList();
                }

                // Shares the static lock with IsLicensed and the constructor, so a feature-info
                // query and a status query never reach the worker at the same time.
                lock (LockObject)
                {
                    // NOTE: Re-read the cache. Did you get anything? This is a race condition, if not go ahead.
                    lcStatus = ReadFromCache<FeatureInfo>
                    (
                        features: request.Features.ToList(),
                        cacheKey: cacheKey,
                        missingFeatures: out missingFeatures
                    );
                    if
                    (
                        (missingFeatures == null || missingFeatures.Count == 0)
                        &&
                        lcStatus != null
                    )
                    {
                        return lcStatus.Select(a => a.Value).ToList();
                    }

                    _licenseManager.InitializeRms();
                    // The worker's full answer replaces the response and is then merged into the
                    // cache table, overwriting older entries for the same features.
                    response = _licenseManager.GetFeatureInfo(request);
                    _licenseManager.CleanupRmsResource();
                    // If any returned item lacks a name or version, nothing is cached and the next
                    // call queries the worker again.
                    StoreFeatureInfoOnCache(response, cacheKey);
                }
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.GetFeatureInfo");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.GetFeatureInfo");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.GetFeatureInfo");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.GetFeatureInfo");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.GetFeatureInfo", isStarting: false);
                Dispose(true);
            }

            // Builds one line per feature from the response for the info log; reached only after a
            // worker query or a handled error, never after a cache hit.
            string featureInfo = string.Join(Environment.NewLine, response.Select(a => $"{a.FeatureName} {a.FeatureVersion} = {a.Status} (Exp: {a.ExpiredOn})"));
            LogWriter.Info("CLCLicenseManager.GetFeatureInfo", $"GetFeatureInfo requested. Result: /n{featureInfo}");
            return response;

        }

        /// <summary>
        /// GetLicenseReleaseContent method reads the license release content.
        /// </summary>
        /// <param name="request">Request containing the revoke id</param>
        /// <returns>License release content response</returns>
        public GetLicenseReleaseContentResponse GetLicenseReleaseContent(GetLicenseReleaseContentRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.SetMachineTag");
            AuthorizeHeader();

            GetLicenseReleaseContentResponse response = new GetLicenseReleaseContentResponse();
            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null || string.IsNullOrEmpty(request.RevokeId))
                {
                    // A null request and an empty revoke ID are both reported as an empty request.
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // The revoke ID is bounded by the ActivationId limit of 36 trimmed characters.
                ValidateParamLength("ActivationId", request.RevokeId, mandatory: true);

                response = _licenseManager.GetLicenseReleaseContent(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetMachineTag");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.SetMachineTag", isStarting: false);
                Dispose(true);
            }

            return response;
        }

        /// <summary>
        /// BatchSaveOnlineLicensingOptions method saves the online licensing options.
        /// </summary>
        /// <param name="request">Connection options to be saved</param>
        public void BatchSaveOnlineLicensingOptions(SaveConnectionOptionsRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.BatchSaveOnlineLicensingOptions");
            AuthorizeHeader();

            try
            {
                // Validate Request header - if missing null raise error.
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Only null is rejected; the options reach the worker without field checks, and
                // nothing is returned to the caller.
                _licenseManager.BatchSaveOnlineLicensingOptions(request);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetMachineTag");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.BatchSaveOnlineLicensingOptions", isStarting: false);
                Dispose(true);
            }
        }

        /// <summary>
        /// GetOnlineLicensingOptions method performs the get online licensing options call.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ConnectionOption> GetOnlineLicensingOptions(GetConnectionOptionRequest request)
        {
            LogWriter.MethodLog("CLCLicenseManager.GetOnlineLicensingOptions");
            AuthorizeHeader();

            // NOTE: Return empty list instead of null
            List<ConnectionOption> options = new List<ConnectionOption>();
            try
            {
                // NOTE: Explicit error to clarify situation to client
                if (request == null)
                {
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Options are materialized and those with a blank display name are dropped; e.g.
                // three options where one has DisplayName "  " return two.
                var collection = _licenseManager.GetOnlineLicensingOptions(request).ToList();
                collection.RemoveAll(o => string.IsNullOrWhiteSpace(o.DisplayName));
                options = collection;
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetMachineTag");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager.GetOnlineLicensingOptions", isStarting: false);
                Dispose(true);
            }

            // When a handler returns after an error, this is still the empty list created at the
            // start, not null.
            return options;
        }

        /// <summary>
        /// ReadConnectionOption method performs option reading.
        /// </summary>
        /// <param name="sourceMessage">Message Data</param>
        /// <returns>Connection Option</returns>
        public ConnectionOption ReadConnectionOption(byte[] sourceMessage)
        {
            LogWriter.MethodLog("CLCLicenseManager_ReadConnectionOption");
            AuthorizeHeader();

            ConnectionOption connectionOption = new ConnectionOption();
            try
            {
                // Validate Request header - if missing null raise error.
                if (sourceMessage == null)
                {
                    // Only a null array is rejected; an empty array is passed on to the worker.
                    throw Error.ApiParameterMissing("Empty Request");
                }

                // Reading the message is left to the worker; when a handler returns after an
                // error, the new empty ConnectionOption is returned.
                connectionOption = _licenseManager.ReadConnectionOption(sourceMessage);
            }
            catch (InvalidInputException exception)
            {
                HandleInvalidInputException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (AuthorizationException exception)
            {
                HandleAuthorizationException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (UnexpectedTechnicalException exception)
            {
                HandleUnexpectedException(exception, "CLCLicenseManager.SetMachineTag");
            }
            catch (Exception ex)
            {
                HandleUnexpectedException(ex, "CLCLicenseManager.SetMachineTag");
            }
            finally
            {
                LogWriter.MethodLog("CLCLicenseManager_ReadConnectionOption", isStarting: false);
                Dispose(true);
            }

            return connectionOption;
        }
    }
}
