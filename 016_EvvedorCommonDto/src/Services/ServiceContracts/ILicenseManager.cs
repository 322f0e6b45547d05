/*
 * Declares a WCF service contract for license work: activation online, offline, as a preview or as
 * a grace period, deactivation, queries about licenses, features, history and the system id, and
 * settings for proxy, connection options and machine tags. Each operation takes and returns
 * data-contract types, and its FaultContract attributes list the typed faults it may send back.
 * Every operation lists UnexpectedTechnicalExceptionFault and AuthorizationFault. The contract
 * itself carries no state and imposes no call order.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Evvedor.Common.Dto.Common.FaultContracts;
using Evvedor.Common.Dto.Services.DataContracts;

namespace Evvedor.Common.Dto.Services.ServiceContracts
{
    /// <summary>
    /// The contract namespace is part of the wire identity, so changing it or renaming an operation
    /// breaks clients built against the current contract.
    /// </summary>
    [ServiceContract(Namespace = "http://Evvedor.Common.Dto.Services.ServiceContracts")]
    public interface ILicenseManager
    {
        /// <summary>
        /// A client receives a fault typed only when the service throws FaultException with a
        /// detail type listed on that operation; any other exception reaches it as an untyped
        /// fault.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(SystemIdReadFault))]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(ActivatePreviewLicenseFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ActivatePreviewResponse ProductKeyPreviewDetails(ActivatePreviewRequest request);

        /// <summary>
        /// ActivateLicense and ActivateLicenseOffline both return ActivateResponsev4, so a change
        /// to that type affects both operations.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(SystemIdReadFault))]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(ActivateLicenseFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ActivateResponsev4 ActivateLicense(ActivateRequest request);

        /// <summary>
        /// Unlike online activation, StartGraceLicense lists no SystemIdReadFault or
        /// ApiConnectionFault, so neither can reach the client as a typed fault from this
        /// operation.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(ActivateLicenseFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        StartGraceResponse StartGraceLicense(StartGraceRequest request);

        [OperationContract]
        [FaultContract(typeof(ActivateLicenseFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ActivateResponsev4 ActivateLicenseOffline(ActivateOfflineRequest request);

        /// <summary>
        /// In WCF the parameter name becomes the message element name, so renaming
        /// deactivationRequest changes the wire format.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(LicenseRevocationFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        DeactivateResponse DeactivateLicense(DeactivateRequest deactivationRequest);

        /// <summary>
        /// These three queries take no input, which is why they list no InvalidInputFault; WCF
        /// serializes the returned sequence only after the method returns.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<LicenseListItem> GetAllLicenses();

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<LicenseDetails> GetAllLicenseDetails();

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<GraceLicenseDetails> GetGraceLicenseDetails();
      
        /// <summary>
        /// GetFeatureInfo takes a request, so unlike the parameterless queries it can also return
        /// InvalidInputFault.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<FeatureInfo> GetFeatureInfo(GetFeatureInfoRequest request);

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<LicenseHistory> ReadLicenseHistory();

        /// <summary>
        /// GetConnectionStatus takes the ProxyCredentials directly rather than inside a request
        /// wrapper.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ConnectionStatusResponse GetConnectionStatus(ProxyCredentials proxyDetails);

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(SystemIdReadFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ReadSystemIdResponse GetSystemId();

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        LicenseStatusResponse IsLicensed(LicenseStatusRequest request);

        [OperationContract]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        [FaultContract(typeof(RegisterFeatureFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        FeatureRegisterResponse RegisterFeature(FeatureRegisterRequest request);

        [OperationContract]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        FeatureUnregisterResponse UnregisterFeature(FeatureUnregisterRequest request);

		/// <summary>
		/// This is the only operation that lists LicenseValidationFault and LicenseReadFault; it
		/// also lists LicenseRevocationFault, which DeactivateLicense shares.
		/// </summary>
		[OperationContract]
		[FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
		[FaultContract(typeof(LicenseRevocationFault))]
		[FaultContract(typeof(LicenseValidationFault))]
		[FaultContract(typeof(LicenseReadFault))]
		[FaultContract(typeof(InvalidInputFault))]
		[FaultContract(typeof(AuthorizationFault))]
		DeactivateOfflineResponse DeactivateOfflineApplyPermission(DeactivateOfflineRequest request);

        /// <summary>
        /// GetProxyDetails and SetProxyDetails return the same ProxySettingResponse type.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ProxySettingResponse GetProxyDetails();

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ProxySettingResponse SetProxyDetails(ProxySettingRequest request);

        /// <summary>
        /// SetMachineTag and GetMachineTag list the same set of faults.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(SystemIdReadFault))]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(MachineTagFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        SetMachineTagResponse SetMachineTag(SetMachineTagRequest request);

        [OperationContract]
        [FaultContract(typeof(SystemIdReadFault))]
        [FaultContract(typeof(ApiConnectionFault))]
        [FaultContract(typeof(MachineTagFault))]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        GetMachineTagResponse GetMachineTag(GetMachineTagRequest request);

        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        GetLicenseReleaseContentResponse GetLicenseReleaseContent(GetLicenseReleaseContentRequest request);
        
        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        IEnumerable<ConnectionOption> GetOnlineLicensingOptions(GetConnectionOptionRequest request);

        /// <summary>
        /// IsOneWay is not set, so despite the void return the call is still request-reply: the
        /// client waits and can receive the listed faults.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        void BatchSaveOnlineLicensingOptions(SaveConnectionOptionsRequest request);

        /// <summary>
        /// The raw byte array travels as a single serialized value, base64-encoded in XML messages,
        /// and the operation returns one parsed ConnectionOption.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(UnexpectedTechnicalExceptionFault))]
        [FaultContract(typeof(InvalidInputFault))]
        [FaultContract(typeof(AuthorizationFault))]
        ConnectionOption ReadConnectionOption(byte[] sourceMessage);
    }
}
