/*
 * Declares the storage contract the licence service works against: opening and closing the store,
 * reading all features and feature licences, adding features, updating connected counts and legacy
 * features, and unregistering features. Each call returns a list, an int, a flag, a string or a
 * FeatureUnregisterStatus.
 */
using System.Collections.Generic;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.LicenseStore.Impl;
using Evvedor.Service.NextGen.LicenseStore.Implementation;

namespace Evvedor.Service.LicenseStore;

public interface IDataAccess
{
    void OpenDb();
    void CloseDb();
    List<Features> GetAllFeatures();
    List<FeatureLicenses> GetAllFeatureLicenses();

    int AddFeature(Features featureInfo, bool isStartGrace);

    bool UpdateConnectedCount(string featureName, string featureVersion, int consumedCount);

    string UpdateLegacyFeature(string featureName, string featureVersion, string oldProductName,
        string newBaseProductName, string newBaseProductDisplayName, bool isLegacyFeatureFromUpdate);

    FeatureUnregisterStatus UnregisterFeature(string baseProductName, string baseProductVersion, string featureName,
        string featureVersion);

    // The licence records, machine tag and licensing environments that the licence service keeps.
    void AddFeatureLicense(FeatureLicenses featureLicense);
    bool DeactivateFeatureLicense(string activationId, double deactivatedOn);
    GetMachineTagResponse GetMachineTag();
    /// <summary>
    /// Takes the stamp separately from the request, while GetMachineTagResponse returns it as its
    /// UtcStamp field.
    /// </summary>
    void SetMachineTag(SetMachineTagRequest request, long utcStamp);
    List<ConnectionOptionData> GetConnectionOptions();
    /// <summary>
    /// Accepts any sequence, while GetConnectionOptions returns a List of the same
    /// ConnectionOptionData type.
    /// </summary>
    void SaveConnectionOptions(IEnumerable<ConnectionOptionData> connectionOptions);
}
