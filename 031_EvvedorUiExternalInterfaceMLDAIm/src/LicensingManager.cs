/*
 * Passes licensing calls through to LicenseManagerProxy and hands back the proxy's results. Each
 * forwarding method builds a new proxy for the call, so the class keeps no instance state between
 * calls. The calls that change licenses are grace start, online and offline activation,
 * deactivation and applied offline deactivation. Once the proxy returns, these raise the static
 * LicenseUpdated event with status "0". The read, proxy-setting and machine-tag methods return the
 * proxy's result directly and raise nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Dto.Services.ServiceContracts;
using Evvedor.Mlda;

namespace Evvedor.Ui.ExternalInterface.MLDA.Impl
{
    public class LicensingManager : ILicenseManager
    {
        /// <summary>
        /// The event is static, so one subscription hears changes made through every
        /// LicensingManager instance. Handlers run synchronously inside the licensing call, so a
        /// slow or throwing handler delays or aborts the return of the response.
        /// </summary>
        public static event EventHandler<LicenseUpdatedEventArgs> LicenseUpdated;

        public StartGraceResponse StartGraceLicense(StartGraceRequest request)
        {
            // A fresh proxy per call means nothing from a previous call, such as credentials or
            // settings, is carried over by this class.
            var proxy = new LicenseManagerProxy();

            var response = proxy.StartGraceLicense(request);

            // The null check skips raising when no handler is attached. The raise comes after the
            // proxy call, so if the proxy throws, no notification goes out.
            if (LicenseUpdated != null)
                LicenseUpdated(this, new LicenseUpdatedEventArgs(response.FeatureName, response.FeatureVersion, "0"));

            return response;
        }

        /// <summary>
        /// The activation response holds a list of entries, and the notification reports only the
        /// last one. For example, if the list holds three features, listeners receive the third
        /// feature's name and version.
        /// </summary>
        public ActivateResponsev4 ActivateLicense(ActivateRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.ActivateLicense(request);

            if (LicenseUpdated != null)
                LicenseUpdated(
                    this,
                    new LicenseUpdatedEventArgs(
                        response.Response.LastOrDefault().FeatureName,
                        response.Response.LastOrDefault().FeatureVersion,
                        "0"));

            return response;
        }

        /// <summary>
        /// Offline activation builds its notification the same way as online activation, from the
        /// last entry of the response list.
        /// </summary>
        public ActivateResponsev4 ActivateLicenseOffline(ActivateOfflineRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.ActivateLicenseOffline(request);

            if (LicenseUpdated != null)
                LicenseUpdated(
                    this,
                    new LicenseUpdatedEventArgs(
                        response.Response.LastOrDefault().FeatureName,
                        response.Response.LastOrDefault().FeatureVersion,
                        "0"));
            return response;
        }

        /// <summary>
        /// The deactivation notification carries null feature name and version, so handlers cannot
        /// tell which feature changed and must accept nulls.
        /// </summary>
        public DeactivateResponse DeactivateLicense(DeactivateRequest deactivationRequest)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.DeactivateLicense(deactivationRequest);

            if (LicenseUpdated != null)
                LicenseUpdated(this, new LicenseUpdatedEventArgs(null, null, "0"));

            return response;
        }

        /// <summary>
        /// Pure reads like this one return the proxy's sequence as received and never raise
        /// LicenseUpdated.
        /// </summary>
        public IEnumerable<LicenseListItem> GetAllLicenses()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetAllLicenses();

            return response;
        }

        /// <summary>
        /// The caller's proxy credentials go straight to the license proxy for the connection
        /// check. Nothing is stored here.
        /// </summary>
        public ConnectionStatusResponse GetConnectionStatus(ProxyCredentials proxyDetails)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetConnectionStatus(proxyDetails);

            return response;
        }

        public ReadSystemIdResponse GetSystemId()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetSystemId();

            return response;
        }

        public IEnumerable<GraceLicenseDetails> GetGraceLicenseDetails()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetGraceLicenseDetails();

            return response;
        }


        public LicenseStatusResponse IsLicensed(LicenseStatusRequest request)
        {
            throw new NotImplementedException();
        }

        public IEnumerable<LicenseHistory> ReadLicenseHistory()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.ReadLicenseHistory();

            return response;
        }

        public FeatureRegisterResponse RegisterFeature(FeatureRegisterRequest request)
        {
            throw new NotImplementedException();
        }

        public FeatureUnregisterResponse UnregisterFeature(FeatureUnregisterRequest request)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Applying offline deactivation notifies like DeactivateLicense, with null feature name
        /// and version and status "0".
        /// </summary>
        public DeactivateOfflineResponse DeactivateOfflineApplyPermission(DeactivateOfflineRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.DeactivateOfflineApplyPermission(request);

            if (LicenseUpdated != null)
                LicenseUpdated(this, new LicenseUpdatedEventArgs(null, null, "0"));

            return response;
        }

        public ProxySettingResponse GetProxyDetails()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetProxyDetails();

            return response;
        }

        /// <summary>
        /// Changing proxy settings raises no LicenseUpdated event, because it is not treated as a
        /// license change.
        /// </summary>
        public ProxySettingResponse SetProxyDetails(ProxySettingRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.SetProxyDetails(request);

            return response;
        }

        public IEnumerable<LicenseDetails> GetAllLicenseDetails()
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetAllLicenseDetails();

            return response;
        }

        public GetMachineTagResponse GetMachineTag(GetMachineTagRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetMachineTag(request);

            return response;
        }

        /// <summary>
        /// Setting the machine tag is forwarded without any notification, even though it changes
        /// stored state.
        /// </summary>
        public SetMachineTagResponse SetMachineTag(SetMachineTagRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.SetMachineTag(request);

            return response;
        }

        /// <summary>
        /// Previews what a product key would activate without activating it, so no event is raised.
        /// </summary>
        public ActivatePreviewResponse ProductKeyPreviewDetails(ActivatePreviewRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.ProductKeyPreviewDetails(request);

            return response;
        }

        public GetLicenseReleaseContentResponse GetLicenseReleaseContent(GetLicenseReleaseContentRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetLicenseReleaseContent(request);

            return response;
        }

        /// <summary>
        /// Get the feature's qty version and etc
        /// </summary>
        /// <param name="request">List of the feature id</param>
        /// <returns>List of the feature's detail.</returns>
        public IEnumerable<FeatureInfo> GetFeatureInfo(GetFeatureInfoRequest request)
        {
            var proxy = new LicenseManagerProxy();

            var response = proxy.GetFeatureInfo(request);

            return response;
        }

        /// <summary>
        /// This call returns nothing, and any failure surfaces only as an exception from the proxy.
        /// </summary>
        public void BatchSaveOnlineLicensingOptions(SaveConnectionOptionsRequest request)
        {
            var proxy = new LicenseManagerProxy();
            proxy.BatchSaveOnlineLicensingOptions(request);
        }

        public IEnumerable<ConnectionOption> GetOnlineLicensingOptions(GetConnectionOptionRequest request)
        {
            var proxy = new LicenseManagerProxy();
            var response = proxy.GetOnlineLicensingOptions(request);
            return response;
        }

        /// <summary>
        /// The raw message bytes go to the proxy unchanged, and the proxy builds the
        /// ConnectionOption from them.
        /// </summary>
        public ConnectionOption ReadConnectionOption(byte[] sourceMessage)
        {
            var proxy = new LicenseManagerProxy();
            var response = proxy.ReadConnectionOption(sourceMessage);
            return response;
        }
    }
}
