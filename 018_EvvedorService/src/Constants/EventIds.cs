/*
 * Holds compile-time string constants that label operations. Each value joins an owner name such
 * as RMSLicenseManager, XmlDataAccess, SwmApi or CLCLicenseManager to an operation name. No method
 * runs here. Because every value is const, its text is copied into each caller's compiled code, so
 * a caller in another assembly keeps the old text until it is rebuilt. The separator between owner
 * and operation is sometimes a dot, sometimes an underscore and sometimes nothing, so no single
 * rule splits a value back into owner and operation.
 */
namespace Evvedor.Service.Constants;

/// <summary>
/// Every member is const, so nothing is allocated or initialised at runtime, and any member can
/// serve as an attribute argument or a switch case label.
/// </summary>
public static class EventIds
{
    /// <summary>
    /// Root label for the API client group; the next two values are built from it by concatenation
    /// and read "SWMApiClient.BuildRequest" and "SWMApiClient.CallAPI", so editing this text
    /// renames both.
    /// </summary>
    public const string APICLIENT = "SWMApiClient";
    public const string APICLIENTBUILDREQUEST = APICLIENT + ".BuildRequest";
    public const string APICLIENTCALLAPI = APICLIENT + ".CallAPI";

    /// <summary>
    /// nameof on the constant's own name yields the literal "CLCLicenseManager". The same
    /// expression is the prefix of every CLCLicenseManager value below, so renaming this member
    /// with an IDE rename changes all of them at once.
    /// </summary>
    public const string CLCLicenseManager = (nameof(CLCLicenseManager));
    /// <summary>
    /// Sub-operations add more dot segments, as in "CLCLicenseManager.Activate.Offline" and
    /// "CLCLicenseManager.Activate.Grace", so a prefix match on "CLCLicenseManager.Activate" picks
    /// up all three activation labels.
    /// </summary>
    public const string CLCLicenseManager_Activate = (nameof(CLCLicenseManager) + ".Activate");
    public const string CLCLicenseManager_Activate_Offline = (nameof(CLCLicenseManager) + ".Activate.Offline");
    public const string CLCLicenseManager_Activate_Grace = (nameof(CLCLicenseManager) + ".Activate.Grace");
    /// <summary>
    /// This value uses an underscore instead of a dot and reads
    /// "CLCLicenseManager_DeactivateLicense", so a prefix match on "CLCLicenseManager." does not
    /// catch it.
    /// </summary>
    public const string CLCLicenseManager_DeactivateLicense = (nameof(CLCLicenseManager) + "_DeactivateLicense");
    public const string CLCLicenseManager_GetAllLicenses = (nameof(CLCLicenseManager) + ".GetAllLicenses");
    public const string CLCLicenseManager_GetAllLicenseDetails = (nameof(CLCLicenseManager) + ".GetAllLicenseDetails");
    public const string CLCLicenseManager_GetConnectionStatus = (nameof(CLCLicenseManager) + ".GetConnectionStatus");
    public const string CLCLicenseManager_GetFeatureLicenses = (nameof(CLCLicenseManager) + ".GetFeatureLicenses");
    public const string CLCLicenseManager_GetSystemId = (nameof(CLCLicenseManager) + ".GetSystemId");
    public const string CLCLicenseManager_GetGraceDetails = nameof(CLCLicenseManager) + ".GetGraceDetails";
    /// <summary>
    /// The owner is written "XMLDataAccess" in capitals, so an ordinal comparison treats
    /// "XMLDataAccess.GetFeatureLicenses" as a different owner from the "XmlDataAccess" labels
    /// further down.
    /// </summary>
    public const string XMLDataAccess_GetFeatureLicenses = "XMLDataAccess.GetFeatureLicenses";
    /// <summary>
    /// The owner text is a literal rather than a nameof, so an IDE rename of any symbol leaves
    /// "RMSLicenseManager.IsLicensed" unchanged.
    /// </summary>
    public const string RMSLicenseManager_IsLicensed = ("RMSLicenseManager" + ".IsLicensed");
    public const string CLCLicenseManager_IsLicensed = (nameof(CLCLicenseManager) + ".IsLicensed");
    public const string CLCLicenseManager_ReadLicenseHistory = (nameof(CLCLicenseManager) + ".ReadLicenseHistory");
    public const string CLCLicenseManager_RegisterFeature = (nameof(CLCLicenseManager) + ".RegisterFeature");

    public const string EncryptDecrypt_Decrypt = ("EncryptDecrypt" + ".Decrypt");
    public const string EncryptDecrypt_Encrypt = ("EncryptDecrypt" + ".Encrypt");

    /// <summary>
    /// The RMSLicenseManager group starts here and continues in several blocks below. Most of its
    /// members join the literal "RMSLicenseManager" to an operation with a dot.
    /// </summary>
    public const string RMSLicenseManager_ActivateLicense = ("RMSLicenseManager" + ".ActivateLicense");
    public const string RMSLicenseManager_UpdateLegacyFeatures = ("RMSLicenseManager" + ".UpdateLegacyFeatures");
    public const string RMSLicenseManager_ActivateGrace = ("RMSLicenseManager" + ".ActivateGrace");
    /// <summary>
    /// The two offline activation labels differ only by a ".License" segment: this one reads
    /// "RMSLicenseManager.Activate.License.Offline" and the next reads
    /// "RMSLicenseManager.Activate.Offline".
    /// </summary>
    public const string RMSLicenseManager_Activate_License_Offline = ("RMSLicenseManager" + ".Activate.License.Offline");
    public const string RMSLicenseManager_Activate_Offline = ("RMSLicenseManager" + ".Activate.Offline");
    public const string RMSLicenseManager_StartGraceLicense = ("RMSLicenseManager" + ".StartGraceLicense");
    public const string RMSLicenseManager_ValidateOfflineActivationStackableContent = ("RMSLicenseManager" + ".ValidateOfflineActivationStackableContent");
    public const string RMSLicenseManager_ValidateOfflineActivationContent = ("RMSLicenseManager" + ".ValidateOfflineActivationContent");
    
    public const string RMSLicenseManager_DeactivateLicense = ("RMSLicenseManager" + ".DeactivateLicense");
    public const string RMSLicenseManager_DeactivateByLicenseDeactivationFile = ("RMSLicenseManager" + ".DeactivateByLicenseDeactivationFile");
    /// <summary>
    /// Uses an underscore separator, so the value reads
    /// "RMSLicenseManager_GetAllLicensesInformation".
    /// </summary>
    public const string RMSLicenseManager_GetAllLicensesInformation = "RMSLicenseManager" + "_GetAllLicensesInformation";
    public const string RMSLicenseManager_GetFeaturesFromRms = ("RMSLicenseManager" + ".GetFeaturesFromRms");
    public const string RMSLicenseManager_GetVLSLicenseInfo = "RMSLicenseManager" + ".GetVLSLicenseInfo";
    public const string RMSLicenseManager_GetVLSFeatureInfo = "RMSLicenseManager" + ".GetVLSFeatureInfo";
    public const string RMSLicenseManager_GetFeatureInfo = ("RMSLicenseManager" + ".GetFeatureInfo");

    public const string RMSLicenseManager_GetLicense = ("RMSLicenseManager" + ".GetLicense");
    public const string RMSLicenseManager_GetLicensesFromRms = ("RMSLicenseManager" + ".GetLicensesFromRms");
    public const string RMSLicenseManager_GetSystemId = ("RMSLicenseManager" + ".GetSystemId");
    public const string RMSLicenseManager_IsLicenseByRms = ("RMSLicenseManager" + ".IsLicenseByRms");
    /// <summary>
    /// This label and the next four use an underscore, as in "RMSLicenseManager_ReadLicenseHash",
    /// so matching on the dotted "RMSLicenseManager." form does not find them.
    /// </summary>
    public const string RMSLicenseManager_ReadLicense = "RMSLicenseManager" + "_ReadLicense";
    public const string RMSLicenseManager_ReadClientInfo = "RMSLicenseManager" + "_ReadClientInfo";
    public const string RMSLicenseManager_ReadLicenseFile = "RMSLicenseManager" + "_ReadLicenseFile";
    public const string RMSLicenseManager_ReadLicenseInfo = "RMSLicenseManager" + "_ReadLicenseInfo";
    public const string RMSLicenseManager_ReadLicenseHash = "RMSLicenseManager" + "_ReadLicenseHash";
    /// <summary>
    /// The text is "RMSLicenseManager.GetConnectionStatus", the same as
    /// RMSLicenseManager_GetConnectionStatus further down, so a comparison on the string value
    /// cannot tell the two labels apart.
    /// </summary>
    public const string RMSLicenseManager_Status = ("RMSLicenseManager" + ".GetConnectionStatus");
    public const string RMSLicenseManager_UpdateLicenseRevokeStatus = "RMSLicenseManager" + ".UpdateLicenseRevokeStatus";
    public const string RMSLicenseManager_UpdateLicenseStore = ("RMSLicenseManager" + ".UpdateLicenseStore");
    public const string RMSLicenseManager_UpdateMachineTagInLicenseStore = ("RMSLicenseManager" + ".UpdateMachineTagInLicenseStore");
    public const string RMSLicenseManager_UpdateLicenseStoreRevoke = ("RMSLicenseManager" + ".UpdateLicenseStoreRevoke");
    public const string RMSLicenseManager_BatchSaveOnlineLicensingOptions = ("RMSLicenseManager" + ".BatchSaveOnlineLicensingOptions");


    /// <summary>
    /// The member name has no owner prefix, but the value reads "RMSLicenseManager.GetAPIInstance",
    /// so a text match places it in that group.
    /// </summary>
    public const string GetAPIInstance = "RMSLicenseManager" + ".GetAPIInstance";

    /// <summary>
    /// SERVICE_START and SERVICE_STOP append with no separator, giving "LicenseServiceStart" and
    /// "LicenseServiceStop". StartEndPoint stands on its own as "StartServiceEndPoint".
    /// </summary>
    public const string SERVICE = "LicenseService";
    public const string SERVICE_START = SERVICE + "Start";
    public const string SERVICE_STOP = SERVICE + "Stop";
    public const string StartEndPoint = "StartServiceEndPoint";

    public const string TrippleDesDocumentEncryption_Decrypt = "TrippleDesDocumentEncryption.Decrypt";
    public const string TrippleDesDocumentEncryption_Encrypt = "TrippleDesDocumentEncryption.Encrypt";


    /// <summary>
    /// nameof on the member itself returns the member name, so this value is
    /// "XmlDataAccess_AddFeature" with an underscore. The next three members, the two GetAll
    /// members below and the machine tag and connection option members built the same way all keep
    /// the underscore. The literal-based XmlDataAccess labels use a dot instead, as in
    /// "XmlDataAccess.GetFeature".
    /// </summary>
    public const string XmlDataAccess_AddFeature = (nameof(XmlDataAccess_AddFeature));
    public const string XmlDataAccess_AddFeatureDeregistration = (nameof(XmlDataAccess_AddFeatureDeregistration));
    public const string XmlDataAccess_AddFeatureDeactivation = (nameof(XmlDataAccess_AddFeatureDeactivation));
    public const string XmlDataAccess_AddFeatureLicense = (nameof(XmlDataAccess_AddFeatureLicense));
    /// <summary>
    /// The literal "XmlDataAccess" joined with a dot gives "XmlDataAccess.DecryptLicenseStore", the
    /// dotted form that most of this block follows.
    /// </summary>
    public const string XmlDataAccess_DecryptLicenseStore = ("XmlDataAccess" + ".DecryptLicenseStore");
    public const string XmlDataAccess_EncryptLicenseStore = ("XmlDataAccess" + ".EncryptLicenseStore");
    public const string XmlDataAccess_GetActivationId = ("XmlDataAccess" + ".GetActivationId");
    public const string XmlDataAccess_GetAllFeatureDeactivations = (nameof(XmlDataAccess_GetAllFeatureDeactivations));
    public const string XmlDataAccess_GetAllFeatureLicenses = (nameof(XmlDataAccess_GetAllFeatureLicenses));
    public const string XmlDataAccess_GetAllFeatures = ("XmlDataAccess" + ".GetAllFeatures");
    public const string XmlDataAccess_GetAllLicenses = ("XmlDataAccess" + ".GetAllLicenses");
    public const string XmlDataAccess_GetFeature = ("XmlDataAccess" + ".GetFeature");
    /// <summary>
    /// GetFeatureElement, GetFeatureElements and GetFeatureElementById differ only in their suffix.
    /// A prefix match on "XmlDataAccess.GetFeatureElement" therefore returns all three, plus
    /// GetFeatureElementFromActivationId further down.
    /// </summary>
    public const string XmlDataAccess_GetFeatureElement = ("XmlDataAccess" + ".GetFeatureElement");
    public const string XmlDataAccess_GetFeatureElements = ("XmlDataAccess" + ".GetFeatureElements");
    public const string XmlDataAccess_GetFeatureElementById = ("XmlDataAccess" + ".GetFeatureElementById");
    /// <summary>
    /// "XmlDataAccess.GetLegacyFeatureElement" is also a prefix of the ForGrace variant on the next
    /// line, so a prefix match finds both.
    /// </summary>
    public const string XmlDataAccess_GetLegacyFeatureElement = ("XmlDataAccess" + ".GetLegacyFeatureElement");
    public const string XmlDataAccess_GetLegacyFeatureElementForGrace = ("XmlDataAccess" + ".GetLegacyFeatureElementForGrace");
    public const string XmlDataAccess_UpdateLegacyFeatureElementForGrace = ("XmlDataAccess" + ".UpdateLegacyFeatureElementForGrace");
    public const string XmlDataAccess_GetFeatureLicense = ("XmlDataAccess" + ".GetFeatureLicense");
    public const string XmlDataAccess_GetFeatureLicenseElement = ("XmlDataAccess" + ".GetFeatureLicenseElement");
    public const string XmlDataAccess_GetMaxFeatureid = ("XmlDataAccess" + ".GetMaxFeatureid");
    public const string XmlDataAccess_GetRevokeElement = ("XmlDataAccess" + ".GetRevokeElement");
    public const string XmlDataAccess_LoadLicenseStore = ("XmlDataAccess" + ".LoadLicenseStore");
    public const string XmlDataAccess_UpdateDeactivationStatus = ("XmlDataAccess" + ".UpdateDeactivationStatus");
    public const string XmlDataAccess_GetFeatureElementFromActivationId = ("XmlDataAccess" + ".GetFeatureElementFromActivationId");

    /// <summary>
    /// Self-named with nameof, so the value reads "XmlDataAccess_SetMachineTag". The related
    /// "XmlDataAccess.UpdateMachineTagPortalUtc" further down uses a dot.
    /// </summary>
    public const string XmlDataAccess_SetMachineTag = nameof(XmlDataAccess_SetMachineTag);
    public const string XmlDataAccess_GetMachineTag = nameof(XmlDataAccess_GetMachineTag);

    /// <summary>
    /// These three use the same self-naming and read "XmlDataAccess_SaveConnectionOption",
    /// "XmlDataAccess_SaveConnection" and "XmlDataAccess_DeleteConnectionOption". The first begins
    /// with the second's text, so a prefix match on SaveConnection finds both.
    /// </summary>
    public const string XmlDataAccess_SaveConnectionOption = nameof(XmlDataAccess_SaveConnectionOption);
    public const string XmlDataAccess_SaveConnection = nameof(XmlDataAccess_SaveConnection);
    public const string XmlDataAccess_DeleteConnectionOption = nameof(XmlDataAccess_DeleteConnectionOption);

    /// <summary>
    /// Every ProxyDataAccess label uses a dot, as in "ProxyDataAccess.LoadProxySetting".
    /// LoadProxySetting and LoadProxyElement share the prefix "ProxyDataAccess.LoadProxy".
    /// </summary>
    public const string ProxyDataAccess_CreateProxySettingStore = ("ProxyDataAccess" + ".CreateProxySettingStore");
    public const string ProxyDataAccess_LoadProxySetting = ("ProxyDataAccess" + ".LoadProxySetting");
    public const string ProxyDataAccess_SetProxySetting = ("ProxyDataAccess" + ".SetProxySetting");
    public const string ProxyDataAccess_GetProxySetting = ("ProxyDataAccess" + ".GetProxySetting");
    public const string ProxyDataAccess_LoadProxyElement = ("ProxyDataAccess" + ".LoadProxyElement");

    /// <summary>
    /// These values use the same nameof prefix as the CLCLicenseManager block above, so a rename of
    /// that member reaches them too.
    /// </summary>
    public const string CLCLicenseManager_UnRegisterFeature = (nameof(CLCLicenseManager) + ".UnRegisterFeature");
    public const string CLCLicenseManager_DeactivateOfflineApplyPermission = (nameof(CLCLicenseManager) + ".DeactivateOfflineApplyPermission");
    public const string CLCLicenseManager_GetProxyDetails = (nameof(CLCLicenseManager) + ".GetProxyDetail");
    public const string CLCLicenseManager_SetProxyDetails = (nameof(CLCLicenseManager) + ".SetProxyDetails");

    public const string CLCLicenseManager_GetMachineTag = (nameof(CLCLicenseManager) + ".GetMachineTag");
    public const string CLCLicenseManager_SetMachineTag = (nameof(CLCLicenseManager) + ".SetMachineTag");
    public const string CLCLicenseManager_ProductKeyPreviewDetails = (nameof(CLCLicenseManager) + ".ProductKeyPreviewDetails");
    /// <summary>
    /// BatchSaveOnlineLicensingOptions exists under both the CLCLicenseManager and the
    /// RMSLicenseManager owners, and only the owner text tells the two values apart.
    /// </summary>
    public const string CLCLicenseManager_BatchSaveOnlineLicensingOptions = (nameof(CLCLicenseManager) + ".BatchSaveOnlineLicensingOptions");

    public const string CLCLicenseManager_GetOnlineLicensingOptions = (nameof(CLCLicenseManager) + ".GetOnlineLicensingOptions");
    /// <summary>
    /// Underscore form, so the value reads "CLCLicenseManager_ReadConnectionOption".
    /// </summary>
    public const string CLCLicenseManager_ReadConnectionOption = nameof(CLCLicenseManager) + "_ReadConnectionOption";
    public const string RMSLicenseManager_GetOnlineLicensingOptions = ("RMSLicenseManager" + ".GetOnlineLicensingOptions");

    public const string CLCLicenseManager_GetFeatureInfo = (nameof(CLCLicenseManager) + ".GetFeatureInfo");
    /// <summary>
    /// Both vendor-info mapping labels share the prefix "RMSLicenseManager.MapVendorInfoTo" and end
    /// in LicenseType and StackableLicense.
    /// </summary>
    public const string RMSLicenseManager_MapVendorInfoToLicenseType = "RMSLicenseManager" + ".MapVendorInfoToLicenseType";
    public const string RMSLicenseManager_MapVendorInfoToStackableLicense = "RMSLicenseManager" + ".MapVendorInfoToStackableLicense";
    public const string RMSLicenseManager_ConfirmRevocation = ("RMSLicenseManager" + ".ConfirmRevocation");
    public const string RMSLicenseManager_DeactivateOfflineApplyPermission = ("RMSLicenseManager" + ".DeactivateOfflineApplyPermission");
    public const string RMSLicenseManager_CreateLicenseReleaseFileContents = ("RMSLicenseManager" + ".CreateLicenseReleaseFileContents");
    public const string RMSLicenseManager_CreateLicenseReleaseFolder = ("RMSLicenseManager" + ".CreateLicenseReleaseFolder");
    public const string RMSLicenseManager_DecodeLicenseReleaseFile = ("RMSLicenseManager" + ".DecodeLicenseReleaseFile");
    public const string RMSLicenseManager_GenerateLicenseReleaseFile = ("RMSLicenseManager" + ".GenerateLicenseReleaseFile");
    /// <summary>
    /// GetAllLicenses and GetAllLicenseDetails match the CLCLicenseManager members of the same
    /// names, and the values differ only in their owner text.
    /// </summary>
    public const string RMSLicenseManager_GetAllLicenses = ("RMSLicenseManager" + ".GetAllLicenses");
    public const string RMSLicenseManager_GetAllLicenseDetails = ("RMSLicenseManager" + ".GetAllLicenseDetails");
    public const string RMSLicenseManager_GetAllDeactivatedLicenses = ("RMSLicenseManager" + ".GetAllDeactivatedLicenses");
    public const string RMSLicenseManager_GetRmsActivatedLicenseInfo = ("RMSLicenseManager" + ".GetRmsActivatedLicenseInfo");

    public const string RMSLicenseManager_GetConnectionStatus = ("RMSLicenseManager" + ".GetConnectionStatus");
    public const string RMSLicenseManager_GetLicenseDeactivationFile = ("RMSLicenseManager" + ".GetLicenseDeactivationFile");

    public const string RMSLicenseManager_GetVendorInfo = ("RMSLicenseManager" + ".GetVendorInfo");
    public const string RMSLicenseManager_InstallLicense = ("RMSLicenseManager" + ".InstallLicense");
    public const string RMSLicenseManager_InitializeRms = ("RMSLicenseManager" + ".InitializeRms");
    public const string RMSLicenseManager_InstallFeatureOnXmlStore = ("RMSLicenseManager" + ".InstallFeatureOnXmlStore");
    public const string RMSLicenseManager_ReadLicenseHistory = ("RMSLicenseManager" + ".ReadLicenseHistory");
    public const string RMSLicenseManager_RegisterFeature = ("RMSLicenseManager" + ".RegisterFeature");
    public const string RMSLicenseManager_UnRegisterFeature = ("RMSLicenseManager" + ".UnRegisterFeature");
    public const string RMSLicenseManager_UploadLicenseDeactivationFile = ("RMSLicenseManager" + ".UploadLicenseDeactivationFile");
    public const string RMSLicenseManager_ValidateLicenseDeactivationFile = ("RMSLicenseManager" + ".ValidateLicenseDeactivationFile");
    public const string RMSLicenseManager_ValidatePermissionFeatureNameAndVersion = ("RMSLicenseManager" + ".ValidatePermissionFeatureNameAndVersion");

    public const string RMSLicenseManager_GetProxyDetails = ("RMSLicenseManager" + ".GetProxyDetails");
    public const string RMSLicenseManager_SetProxyDetails = ("RMSLicenseManager" + ".SetProxyDetails");
    public const string RMSLicenseManager_UpdateLicenseDb = ("RMSLicenseManager" + ".UpdateLicenseDb");
    /// <summary>
    /// These five close the group with underscore separators, as in
    /// "RMSLicenseManager_DeleteLicenseFromRmsFile". The extra spaces before the plus sign in
    /// GetLicensesFromRequest do not reach the value.
    /// </summary>
    public const string RMSLicenseManager_DeleteLicense = ("RMSLicenseManager" + "_DeleteLicense");
    public const string RMSLicenseManager_GetLicensesFromRequest = ("RMSLicenseManager"  + "_GetLicensesFromRequest");
    public const string RMSLicenseManager_RegisterFeatureToRms = ("RMSLicenseManager" + "_RegisterFeatureToRms");
    public const string RMSLicenseManager_DeleteLicenseFromRmsFile = ("RMSLicenseManager" + "_DeleteLicenseFromRmsFile");
    public const string RMSLicenseManager_DeleteLicenseString = ("RMSLicenseManager" + "_DeleteLicenseString");
    
    /// <summary>
    /// SwmApi labels join the literal "SwmApi" with a dot, as in "SwmApi.GetAccessToken". Its
    /// casing differs from "SWMApiClient" and "SWMAPIClient" used elsewhere, so a case-sensitive
    /// match on one owner text misses the others.
    /// </summary>
    public const string SwmApi_ActivateLicense = ("SwmApi" + ".ActivateLicense");
    public const string SwmApi_GetActivateLicense = ("SwmApi" + ".GetActivateLicense");
    public const string SwmApi_ConfirmRevocation = ("SwmApi" + ".ConfirmRevocation");
    public const string SwmApi_GetAccessToken = ("SwmApi" + ".GetAccessToken");
    public const string SwmApi_GetConnectionStatus = ("SwmApi" + ".GetConnectionStatus");
    public const string SwmApi_GetExistingLicenseDeactivationFile = ("SwmApi" + ".GetExistingLicenseDeactivationFile");
    public const string SwmApi_PostLicenseDeactivationFile = ("SwmApi" + ".PostLicenseDeactivationFile");

    public const string XmlDataAccess_RemoveFeatureElement = ("XmlDataAccess" + ".RemoveFeatureElement");
    public const string XmlDataAccess_UnRegisterFeature = ("XmlDataAccess" + ".UnRegisterFeature");

    //ProxyHandler
    public const string SWMAPIClient_UpdateProxySettings = ("SWMAPIClient" + ".UpdateProxySettings");
    /// <summary>
    /// The owner text here is "SWMAPIClient", not the "SWMApiClient" of APICLIENT at the top, so an
    /// ordinal comparison treats the two as different owners.
    /// </summary>
    public const string SWMAPIClient_IsProxyAuthenticationRequired = ("SWMAPIClient" + ".IsProxyAuthenticationRequired");
    public const string SWMAPIClient_SetProxySettings = ("SWMAPIClient" + ".SetProxySettings");
    /// <summary>
    /// Listed under the ProxyHandler heading, but the value carries the RMSLicenseManager owner:
    /// "RMSLicenseManager.IsLicenseActive".
    /// </summary>
    public const string RMSLicenseManager_IsLicenseActive = ("RMSLicenseManager" + ".IsLicenseActive");
    //system
    public const string ConvertJsonToObject = "ConvertJsonToObject";

    //Machine Tag
    public const string SwmApi_GetMachineTag = "SwmApi" + ".GetMachineTag";
    /// <summary>
    /// SetMachineTag and ProductKeyPreviewDetails under SwmApi pair with same-named
    /// RMSLicenseManager and CLCLicenseManager labels, and only the owner text differs.
    /// </summary>
    public const string SwmApi_SetMachineTag = "SwmApi" + ".SetMachineTag";
    public const string SwmApi_ProductKeyPreviewDetails = "SwmApi" + ".ProductKeyPreviewDetails";
    public const string XmlDataAccess_UpdateMachineTagPortalUtc = "XmlDataAccess" + ".UpdateMachineTagPortalUtc";
    public const string RMSLicenseManager_GetMachineTag = "RMSLicenseManager" + ".GetMachineTag";
    public const string RMSLicenseManager_ProductKeyPreviewDetails = "RMSLicenseManager" + ".ProductKeyPreviewDetails";
    public const string RMSLicenseManager_SetMachineTag = "RMSLicenseManager" + ".SetMachineTag";
    public const string RMSLicenseManager_GetLicenseReleaseContent = "RMSLicenseManager" + ".GetLicenseReleaseContent";

    //ConnectionOption
    public const string XmlDataAccess_GetConnectionOptionElement = "XmlDataAccess" + ".GetConnectionOptionElement";
    /// <summary>
    /// GetOnlineLicensingOptions appears under three owners, XmlDataAccess, CLCLicenseManager and
    /// RMSLicenseManager, and only the prefix separates the values.
    /// </summary>
    public const string XmlDataAccess_GetOnlineLicensingOptions = "XmlDataAccess" + ".GetOnlineLicensingOptions";

    //Update-Patch
    public const string SwmApi_GetProductUpdates = "SwmApi" + ".GetProductUpdates";
    /// <summary>
    /// The owner text is "UpdateModels", giving "UpdateModels.InsertOrUpdateProductUpdateDetails".
    /// </summary>
    public const string UpdateModels_InsertOrUpdateProductUpdateDetails = "UpdateModels" + ".InsertOrUpdateProductUpdateDetails";
    public const string SwmApi_GetActiveUrl = "SwmApi" + ".GetActiveUrl";
    /// <summary>
    /// The member name has no owner, but the value reads
    /// "ValidateModelAttribute.OnActionExecuting".
    /// </summary>
    public const string OnActionExecuting = "ValidateModelAttribute" + ".OnActionExecuting";

    
    // Stackable Feature
    public const string RMSLicenseManager_Helpers_GetCompatiblePacks = "RmsLicenseManager" + ".Helpers.GetCompatiblePacks";
    public const string RMSLicenseManager_Helpers_GetDescription = "RmsLicenseManager" + ".Helpers.GetDescription";
}
