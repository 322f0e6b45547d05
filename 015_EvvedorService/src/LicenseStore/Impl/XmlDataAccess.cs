/*
 * Keeps the license store as an XDocument in memory and writes the whole document back to a file
 * after changes, passing the bytes through EvvedorSecurity.Protect on write and
 * EvvedorSecurity.Unprotect on read. The root licStore holds an ftrs section of ftr feature
 * records and an ftrlcs section of ftrlc license records, which are linked by the ftrid value.
 * OpenDb and CloseDb keep a reference count, and only the first OpenDb loads or creates the file.
 * Most public methods read xDocument without a null check, so callers must call OpenDb first.
 * AddFeature, UnregisterFeature and the legacy update methods find records through the
 * GetFeatureElement family and then edit elements in place before saving.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Microsoft.Extensions.Logging;
using Evvedor.Service.LicenseStore.Interface;
using Evvedor.Service.NextGen.Constants;
using Evvedor.Service.NextGen.Constants.Exceptions;
using Evvedor.Service.NextGen.Constants.Model;
using Evvedor.Service.NextGen.LicenseStore.Implementation;
using Evvedor.Service.Constants;
using Evvedor.Service.Constants.CustomAttributes;
using Evvedor.Service.Constants.Enum;
using Evvedor.Service.Constants.Properties;

namespace Evvedor.Service.LicenseStore.Impl;

public partial class XmlDataAccess : IDataAccess
{
    #region Private Members

    /// <summary>
    /// Null when no logger factory was passed, because the constructor creates it with the ?.
    /// operator.
    /// </summary>
    private readonly ILogger<XmlDataAccess> logWriter;

    /// <summary>
    /// Parsed store contents; null before the first OpenDb, after the count drops to zero in
    /// CloseDb, and when loading fails.
    /// </summary>
    private XDocument xDocument;

    /// <summary>
    /// Number of OpenDb calls not yet matched by a CloseDb; the file is read only when this count
    /// is zero at OpenDb.
    /// </summary>
    private int _instasnceCounter;

    private string DbPath { get; }

    #endregion


    public XmlDataAccess(ApplicationSettings appSettings, ILoggerFactory loggerFactor)
    {
        // For a DataBaseFilePath of C:\Data this gives C:\Data\Svc\LicenseDB.xml.
        DbPath = Path.Combine(appSettings.DataBaseFilePath, "Svc", @"LicenseDB.xml");
        logWriter = loggerFactor?.CreateLogger<XmlDataAccess>();
    }

    /// <summary>
    /// Decides whether an incoming stackable feature differs in grace state from a stored record.
    /// The stored record counts as holding grace unless glic is empty and iIa is "0". The result is
    /// true when exactly one side has grace: a new GraceLicense "X" against stored glic "" and iIa
    /// "0" gives true, and both sides empty gives false. Both glic and iIa must exist on the
    /// record, because their Value is read directly.
    /// </summary>
    private bool IsNewFeature(Features newFeature, XElement feature)
    {
        var feature_glic = feature.Element("glic");
        var feature_iIa = feature.Element("iIa");

        var isNewFeatureContainsGraceLicense = !string.IsNullOrEmpty(newFeature.GraceLicense);
        var doesFeatureContainsGraceLicense = !(string.IsNullOrEmpty(feature_glic.Value) && feature_iIa.Value == 0.ToString());

        var isNewFeatureWithGraceAndNotStoredAsGrace = isNewFeatureContainsGraceLicense && !doesFeatureContainsGraceLicense;
        var isNewFeatureWithNoGraceAndAlreadyStoredWithAGraceLicense = !isNewFeatureContainsGraceLicense && doesFeatureContainsGraceLicense;

        var isNewFeature = isNewFeatureWithGraceAndNotStoredAsGrace || isNewFeatureWithNoGraceAndAlreadyStoredWithAGraceLicense;

        return isNewFeature;
    }

    /// <summary>
    /// Returns the ftrid of an existing matching record after updating it in place, or the id of a
    /// newly appended record.
    /// </summary>
    public int AddFeature(Features featureInfo, bool isStartGrace)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess_AddFeature");
        var featureId = 0;

        if (featureInfo == null)
        {
            throw new ArgumentNullException(nameof(featureInfo));
        }

        // Stored as 1 or 0 in the isl element.
        var stackableLicense = featureInfo.IsStackableLicense == true ? 1 : 0;

        XElement feature;

        if (featureInfo.IsStackableLicense)
        {
            // With a grace license the lookup wants iIa other than "0", and without one it wants
            // iIa "0"; a true isStartGrace overrides both and wants iIa "1".
            var isWithGraceLicense = !string.IsNullOrEmpty(featureInfo.GraceLicense);

            feature = GetFeatureElement(featureInfo.Name, featureInfo.Version, featureInfo.BaseProductName, isWithGraceLicense, isStartGrace);
        }
        else
        {
            // Non-stackable features take the first record matching name, version and base product
            // name, whatever their grace state.
            feature = GetFeatureElement(featureInfo.Name, featureInfo.Version, featureInfo.BaseProductName);
        }

        //Support for AdminStudio 6.5SP3 upgrade and above
        //In case of AdminStudio 6.5SP3 upgrade use-case List will return zero numbers of feature.
        //So check feature existence in feature list and
        //in case if exist, get it's feature element using feature id
        if (feature == null)
        {
            // GetAllFeatures maps a missing bpnm to null, so this also matches records with no
            // base product element. The record is then fetched again by its id to get the XElement
            // that can be edited.
            var foundFeature = GetAllFeatures().FirstOrDefault(ftr => ftr.Name == featureInfo.Name &&
                                                                      ftr.Version == featureInfo.Version &&
                                                                      string.IsNullOrEmpty(ftr.BaseProductName));
            if (foundFeature != null)
            {
                feature = GetFeatureElement(foundFeature.FeatureId);
            }
        }

        if (feature != null)
        {
            var ftrid = feature.Element("ftrid");
            if (ftrid != null)
            {
                // A missing or non-numeric ftrid leaves featureId at 0.
                int.TryParse(ftrid.Value, out featureId);
            }

            var feature_glic = feature.Element("glic");
            var feature_iIa = feature.Element("iIa");
            var feature_ion = feature.Element("ion");
            var feature_uion = feature.Element("uion");

            var isExistingFeature = true;

            //this check is to make sure that in the AddFeature the duplicate feature info should not be added,
            //However, in the case of IsStackableLicense:TRUE it is required as there may be feature licenses
            //with same feature information but with Or without Grace info
            if (featureInfo.IsStackableLicense && isStartGrace == false)
            {
                // A record whose grace state differs is not treated as a duplicate, so control
                // skips the update branch and a second record with the same name and version is
                // appended below.
                isExistingFeature = !IsNewFeature(featureInfo, feature);
            }

            if (isExistingFeature) //this check is to make sure that in the AddFeature a duplicate feature info should not be added
            {
                // True for any GraceLicense other than the empty string.
                var isGraceLicenseAdd = featureInfo.GraceLicense != string.Empty;
                var addInstaledOn = false;

                // Base product name and display name are overwritten when present and added when
                // missing, and each block saves the file on its own.
                if (CLCHelper.HasValue(featureInfo.BaseProductName))
                {
                    var baseProductName = feature.Element("bpnm");
                    if (baseProductName != null)
                    {
                        baseProductName.Value = featureInfo.BaseProductName;
                    }
                    else
                    {
                        feature.Add(new XElement("bpnm", featureInfo.BaseProductName));
                    }
                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }

                if (CLCHelper.HasValue(featureInfo.BaseProductDisplayName))
                {
                    var baseProductDisplayName = feature.Element("bpdnm");
                    if (baseProductDisplayName != null)
                    {
                        baseProductDisplayName.Value = featureInfo.BaseProductDisplayName;
                    }
                    else
                    {
                        feature.Add(new XElement("bpdnm", featureInfo.BaseProductDisplayName));
                    }
                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }

                // ProductName must not be null here because Trim is called on it; pdn and pv are
                // only overwritten, never added when missing.
                if (featureInfo.ProductName.Trim().Length > 0)
                {
                    var productName = feature.Element("pdn");
                    if (productName != null)
                    {
                        productName.Value = featureInfo.ProductName;
                        SaveDataInEncryptedFormat(xDocument, DbPath);
                    }
                }

                if (CLCHelper.HasValue(featureInfo.ProductVersion))
                {
                    var productVersion = feature.Element("pv");
                    if (productVersion != null)
                    {
                        productVersion.Value = featureInfo.ProductVersion;
                        SaveDataInEncryptedFormat(xDocument, DbPath);
                    }
                }

                if (CLCHelper.HasValue(featureInfo.FeatureDescription))
                {
                    var featureDescription = feature.Element("ftrdesc");
                    if (featureDescription != null)
                    {
                        featureDescription.Value = featureInfo.FeatureDescription;
                    }
                    else
                    {
                        feature.Add(new XElement("ftrdesc", featureInfo.FeatureDescription));
                    }
                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }

                // A MaxCount of zero or less leaves the stored mxcnt unchanged.
                if (featureInfo.MaxCount > 0)
                {
                    var maxCount = feature.Element("mxcnt");
                    if (maxCount != null)
                    {
                        maxCount.Value = featureInfo.MaxCount.ToString();
                    }
                    else
                    {
                        feature.Add(new XElement("mxcnt", featureInfo.MaxCount));
                    }

                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }

                // isl is always rewritten from the incoming flag, so a record can switch between
                // stackable and non-stackable.
                var islicense = feature.Element("isl");
                if (islicense != null)
                {
                    islicense.Value = stackableLicense.ToString();
                }
                else
                {
                    feature.Add(new XElement("isl", stackableLicense));
                }

                SaveDataInEncryptedFormat(xDocument, DbPath);

                // InstalledOn replaces the stored ion only when ion is empty or uion holds an
                // uninstall stamp. For example, ion "1600000000" with uion "" is kept, while the
                // same ion with uion "1700000000" is replaced. uion itself is not cleared.
                if (feature_ion != null && featureInfo.InstalledOn != string.Empty)
                {
                    if (feature_ion.Value == string.Empty || (feature_uion != null && feature_uion.Value != string.Empty))
                    {
                        addInstaledOn = true;
                    }
                }
                // The grace license is written only when it differs from the stored one, and iIa
                // is then set to "1".
                if (isGraceLicenseAdd && feature_glic != null && feature_glic.Value != featureInfo.GraceLicense)
                {
                    feature_glic.Value = featureInfo.GraceLicense;
                    if (feature_iIa != null)
                    {
                        feature_iIa.Value = 1.ToString();
                    }
                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }
                if (addInstaledOn)
                {
                    feature_ion.Value = featureInfo.InstalledOn;
                    SaveDataInEncryptedFormat(xDocument, DbPath);
                }
                // Existing record path: no new element is created.
                return featureId;
            }
        }

        // The new id is one more than the largest ftrid, so ids 1, 2 and 5 give 6; if the record
        // with id 5 was removed earlier, the next id would be 3.
        featureId = GetMaxFeatureId() + 1;
        // Every field of the record is written, including uion and Ilh from the input, so a fresh
        // record carries the caller's history flag and uninstall stamp.
        var newFtxXml = new XElement("ftr",
            new XElement("bpnm", featureInfo.BaseProductName),
            new XElement("bpv", featureInfo.BaseProductVersion),
            new XElement("bpdnm", featureInfo.BaseProductDisplayName),
            new XElement("ftrid", featureId.ToString()),
            new XElement("ftrnm", featureInfo.Name),
            new XElement("ftrv", featureInfo.Version),
            new XElement("iIa", Convert.ToInt32(featureInfo.GraceStatus).ToString()),
            new XElement("glic", featureInfo.GraceLicense),
            new XElement("pdn", featureInfo.ProductName),
            new XElement("pv", featureInfo.ProductVersion),
            new XElement("ion", featureInfo.InstalledOn),
            new XElement("uion", featureInfo.UnInstalledOn),
            new XElement("Ilh", Convert.ToInt32(featureInfo.IsLicenseHistory).ToString()),
            new XElement("ftrdesc", featureInfo.FeatureDescription),
            new XElement("mxcnt", featureInfo.MaxCount),
            new XElement("isl", stackableLicense),
            new XElement("conncnt", featureInfo.ConnectedCount)
        );
        // A document without a licStore root is rejected before anything is appended.
        var xDocRoot = xDocument.Element("licStore");
        if (xDocRoot == null)
        {
            throw new ArgumentNullException(Resource.ERROR_LICENSE_STORE_TAG_NOT_FOUND);
        }

        // Appending after the last ftr keeps records in insertion order. When there are none the
        // record becomes the first child of the first ftrs; if no ftrs exists the record is not
        // added, but the file is still saved and the new id is still returned.
        var lastFeature = xDocRoot.Elements("ftrs").Descendants("ftr").LastOrDefault();
        if (lastFeature != null)
        {
            lastFeature.AddAfterSelf(newFtxXml);
        }
        else
        {
            var ftxElement = xDocRoot.Elements("ftrs").FirstOrDefault();
            ftxElement?.AddFirst(newFtxXml);
        }

        SaveDataInEncryptedFormat(xDocument, DbPath);
        Logger.MethodLog(logWriter, "XmlDataAccess_AddFeature", false);
        return featureId;
    }

    /// <summary>
    /// Clears the document only when the count reaches zero; a call at zero also clears it.
    /// </summary>
    public void CloseDb()
    {
        if (_instasnceCounter > 0)
        {
            _instasnceCounter--;
        }
        if (_instasnceCounter == 0)
        {
            xDocument = null;
        }
    }

    /// <summary>
    /// Returns an empty list when the store is not loaded. Any parse failure is logged and also
    /// gives an empty list, because the exception occurs inside ToList before the assignment.
    /// </summary>
    public List<FeatureLicenses> GetAllFeatureLicenses()
    {
        Logger.MethodLog(logWriter, "XmlDataAccess_GetAllFeatureLicenses");
        var featureLicenseList = new List<FeatureLicenses>();
        try
        {
            if (xDocument != null)
            {
                // A stored lcs of 7 is reported as status 6. The timestamps aon, eon and don must
                // exist; when empty they become 0, otherwise they are parsed with the invariant
                // culture, so "1700000000.5" parses the same under any locale. Optional text
                // elements that are missing become string.Empty.
                featureLicenseList = xDocument.Descendants("ftrlcs").Descendants("ftrlc").Select(feature => new FeatureLicenses
                {
                    FeatureId = (string)feature.Element("ftrid"),
                    BaseProductName = (string)feature.Element("bpnm"),
                    BaseProductVersion = (string)feature.Element("bpv"),
                    BaseProductDisplayName = (string)feature.Element("bpdnm"),
                    License = (string)feature.Element("lc"),
                    ActivationId = (string)feature.Element("ad"),
                    ActivationSource = (string)feature.Element("ats"),
                    LicenseStatus = (LicenseStatus)((int)feature.Element("lcs") == 7 ? 6 : (int)feature.Element("lcs")),
                    ActivatedOn = string.IsNullOrEmpty(feature.Element("aon").Value) ? 0 : double.Parse(feature.Element("aon").Value, CultureInfo.InvariantCulture),
                    ExpiredOn = string.IsNullOrEmpty(feature.Element("eon").Value) ? 0 : double.Parse(feature.Element("eon").Value, CultureInfo.InvariantCulture),
                    DeactivatedOn = string.IsNullOrEmpty(feature.Element("don").Value) ? 0 : double.Parse(feature.Element("don").Value, CultureInfo.InvariantCulture),
                    AomsOrderNumber = (string)feature.Element("aoms") ?? string.Empty,
                    EnvironmentId = (string)feature.Element("env") ?? string.Empty,
                    LicenseTime = (string)feature.Element("lt") ?? string.Empty,
                    ProductKeyPartial = (string)feature.Element("pkp") ?? string.Empty,
                    RequestorId = (string)feature.Element("rqstr") ?? string.Empty,
                    Sku = (string)feature.Element("sku") ?? string.Empty,
                    LicensingMethod = (string)feature.Element("lm") ?? string.Empty,
                }).ToList();
            }
        }
        catch (Exception ex)
        {
            Logger.Error(logWriter, "XmlDataAccess_GetAllFeatureLicenses", ex.StackTrace);
        }

        Logger.MethodLog(logWriter, "XmlDataAccess_GetAllFeatureLicenses", false);
        return featureLicenseList;
    }

    /// <summary>
    /// No null check on xDocument, so OpenDb must have succeeded first. The explicit int and bool
    /// casts require ftrid, iIa and Ilh on every ftr, and a missing one throws from the cast.
    /// </summary>
    public List<Features> GetAllFeatures()
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetAllFeatures");
        // GraceStatus is derived by IsGraceAllowed rather than copied, so this method can also
        // read license records for features in history.
        var featuresList = xDocument.Descendants("ftrs").Descendants("ftr").Select(feature => new Features
        {
            BaseProductName = (string)feature.Element("bpnm"),
            BaseProductVersion = (string)feature.Element("bpv"),
            BaseProductDisplayName = (string)feature.Element("bpdnm"),
            FeatureId = (string)feature.Element("ftrid"),
            Name = (string)feature.Element("ftrnm"),
            Version = (string)feature.Element("ftrv"),
            ProductName = (string)feature.Element("pdn"),
            ProductVersion = (string)feature.Element("pv") ?? string.Empty,
            GraceStatus = IsGraceAllowed((int)feature.Element("ftrid"), (int)feature.Element("iIa"), (bool)feature.Element("Ilh")),
            GraceLicense = (string)feature.Element("glic"),
            InstalledOn = (string)feature.Element("ion"),
            UnInstalledOn = (string)feature.Element("uion"),
            IsLicenseHistory = (bool)feature.Element("Ilh"),
            FeatureDescription = (string)feature.Element("ftrdesc"),
            MaxCount = GetMaxCountFromTagIfAvailable(feature),
            IsStackableLicense = GetIsStackableLicenseFromTag(feature),
            ConnectedCount = GetIsStackableLicenseFromTag(feature) ? GetDeviceConnectedCountFromTag(feature) : 0
        }).ToList();
        Logger.MethodLog(logWriter, "XmlDataAccess.GetAllFeatures", false);
        return featuresList;
    }

    /// <summary>
    /// A missing mxcnt gives 0; a present but non-numeric value throws from Convert.ToInt32.
    /// </summary>
    private int GetMaxCountFromTagIfAvailable(XElement feature)
    {
        if (feature.Element("mxcnt") != null)
        {
            return Convert.ToInt32(feature.Element("mxcnt").Value);
        }

        Logger.MethodLog(logWriter, "XmlDataAccess.GetAllFeatures");
        return 0;
    }

    private bool GetIsStackableLicenseFromTag(XElement feature)
    {
        // A missing isl counts as not stackable; the XElement bool cast accepts "true", "false",
        // "1" and "0".
        return feature.Element("isl") != null && (bool)feature.Element("isl");
    }

    /// <summary>
    /// A missing conncnt gives 0; a non-numeric value throws.
    /// </summary>
    private int GetDeviceConnectedCountFromTag(XElement feature)
    {
        if (feature.Element("conncnt") == null)
        {
            return 0;
        }

        return Convert.ToInt32(feature.Element("conncnt").Value);
    }

    /// <summary>
    /// Passes isStartGrace false, so the first record matching name, version and base product name
    /// is returned without grace filtering.
    /// </summary>
    public Features GetFeature(string featureName, string featureVersion, string baseProductName)
    {
        return GetFeature(featureName, featureVersion, baseProductName, false);
    }

    /// <summary>
    /// Returns null when no record matches. Unlike GetAllFeatures, GraceStatus here is the raw iIa
    /// value, and MaxCount, IsStackableLicense and ConnectedCount are left at their defaults.
    /// </summary>
    public Features GetFeature(string featureName, string featureVersion, string baseProductName, bool isStartGrace)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeature");
        Features featureInfo = null;
        var feature = GetFeatureElement(featureName, featureVersion, baseProductName, isStartGrace);
        if (feature != null)
        {
            featureInfo = new Features
            {
                FeatureId = (string)feature.Element("ftrid"),
                Name = (string)feature.Element("ftrnm"),
                Version = (string)feature.Element("ftrv"),
                ProductName = (string)feature.Element("pdn"),
                ProductVersion = (string)feature.Element("pv") ?? string.Empty,
                GraceStatus = (int)feature.Element("iIa"),
                InstalledOn = (string)feature.Element("ion"),
                UnInstalledOn = (string)feature.Element("uion"),
                IsLicenseHistory = (bool)feature.Element("Ilh"),
                GraceLicense = (string)feature.Element("glic"),
                BaseProductName = (string)feature.Element("bpnm"),
                BaseProductVersion = (string)feature.Element("bpv"),
                FeatureDescription = (string)feature.Element("ftrdesc"),
                BaseProductDisplayName = (string)feature.Element("bpdnm"),
            };
        }

        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeature", false);
        return featureInfo;
    }

    /// <summary>
    /// Nested opens only raise the count. The first open clears any stale document through CloseDb
    /// and then loads; the count is raised even if loading failed, in which case xDocument stays
    /// null.
    /// </summary>
    public void OpenDb()
    {
        if (_instasnceCounter > 0)
        {
            _instasnceCounter++;
            return;
        }
        CloseDb();
        LoadLicenseStore();
        _instasnceCounter++;
    }

    public FeatureUnregisterStatus UnregisterFeature(string baseProductName, string baseProductVersion,
        string featureName, string featureVersion)
    {
        // Requires a match on name, version, base product name and base product version; every ftr
        // must have these four elements because their Value is read directly.
        Logger.MethodLog(logWriter, "XmlDataAccess.UnRegisterFeature");
        //is the given feature present in the database?
        var existingFeature = xDocument.Descendants("ftrs").Descendants("ftr")
            .FirstOrDefault(ftr => ftr.Element("ftrnm").Value.Equals(featureName) && ftr.Element("ftrv").Value == featureVersion
                                                                                  && ftr.Element("bpnm").Value == baseProductName && ftr.Element("bpv").Value == baseProductVersion);

        if (existingFeature != null)
        {
            Logger.MethodLog(logWriter, "XmlDataAccess.UnRegisterFeature", false);
            // RemoveFeatureElement then chooses between stamping a deregistration and deleting
            // records.
            return RemoveFeatureElement(baseProductName, baseProductVersion, featureName, featureVersion);
        }
        Logger.Warning(logWriter, "XmlDataAccess.UnRegisterFeature", string.Format(Resource.FEATURE_NOT_FOUND_TO_UNREGISTER, featureName,  featureVersion));
        Logger.MethodLog(logWriter, "XmlDataAccess.UnRegisterFeature", false);
        // A missing feature is logged as a warning rather than thrown.
        return FeatureUnregisterStatus.DoesNotExist;
    }

    public string UpdateLegacyFeature(string featureName, string featureVersion, string oldProductName,
        string newBaseProductName, string newBaseProductDisplayName, bool isLegacyFeatureFromUpdate)
    {
        // The legacy lookup matches the old name against pdn, the product name, not against bpnm.
        var ftrElement = GetLegacyFeatureElement(featureName, featureVersion, oldProductName); //Makes the linear iteration
        if (ftrElement != null)
        {
            // Only the first license record with the same ftrid is updated.
            var ftrLcElement = GetLegacyFeatureElement(ftrElement.Element("ftrid").Value);
            // A true flag adds bpnm and bpdnm as new elements; a false flag overwrites existing
            // ones and throws if either is missing.
            if (isLegacyFeatureFromUpdate)
            {
                ftrElement.Add(new XElement("bpnm", newBaseProductName));
                ftrElement.Add(new XElement("bpdnm", newBaseProductDisplayName));

            }
            else
            {
                ftrElement.Element("bpnm").Value = newBaseProductName;
                ftrElement.Element("bpdnm").Value = newBaseProductDisplayName;
            }
            if (ftrLcElement != null) // in the first update its null
            {
                UpdateLegacyFeatureLicense(ftrLcElement, newBaseProductName, newBaseProductDisplayName, isLegacyFeatureFromUpdate);
            }
            SaveDataInEncryptedFormat(xDocument, DbPath);
        }
        // The result is "0" whether or not a record was found.
        return "0";
    }

    /// <summary>
    /// Follows the same add-or-overwrite rule as UpdateLegacyFeature and does not save; the caller
    /// saves once after both records are changed.
    /// </summary>
    private void UpdateLegacyFeatureLicense(XElement featureLicenseRecord, string newBaseProductName, string newBaseProductDisplayName, bool isLegacyFeatureFromUpdate)
    {
        if (isLegacyFeatureFromUpdate)
        {
            featureLicenseRecord.Add(new XElement("bpnm", newBaseProductName));
            featureLicenseRecord.Add(new XElement("bpdnm", newBaseProductDisplayName));
        }
        else
        {
            featureLicenseRecord.Element("bpnm").Value = newBaseProductName;
            featureLicenseRecord.Element("bpdnm").Value = newBaseProductDisplayName;
        }
    }

    /// <summary>
    /// Stamps uion with the current UTC time as a Unix timestamp on the first record matching name,
    /// version and base product name. When no record matches nothing is stamped, but the file is
    /// still rewritten.
    /// </summary>
    public void AddFeatureDeregistration(Features featureInfo)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess_AddFeatureDeregistration");
        if (featureInfo == null)
        {
            throw new InvalidInputException("Invalid Input");
        }

        var feature = GetFeatureElement(featureInfo.Name, featureInfo.Version, featureInfo.BaseProductName);
        feature?.SetElementValue("uion", CLCHelper.ConvertToUnixTimestamp(DateTime.UtcNow));

        SaveDataInEncryptedFormat(xDocument, DbPath);
        Logger.MethodLog(logWriter, "XmlDataAccess_AddFeatureDeregistration", false);
    }


    /// <summary>
    /// Creates an empty file and then writes the protected skeleton with empty ftrs, ftrlcs,
    /// ftrdacts, mtgs and lsenv sections. A failure in File.Create is only logged, and the
    /// following WriteAllBytes can then throw to the caller.
    /// </summary>
    private void CreateLicenseStore()
    {
        try
        {
            Logger.Info(logWriter, "CreateLicenseStore", "DbPath: " + DbPath);
            var file = File.Create(DbPath);
            file.Close();
            file.Dispose();
        }
        catch (Exception ex)
        {
            Logger.Fatal(logWriter, "CreateLicenseStore", ex.Message, ex);
        }

        var newContent = EvvedorSecurity.Protect(System.Text.Encoding.UTF8.GetBytes(
            "<?xml version=\"1.0\" encoding=\"utf-8\" ?><licStore><ftrs></ftrs><ftrlcs></ftrlcs><ftrdacts></ftrdacts><mtgs></mtgs><lsenv></lsenv></licStore>"));

        File.WriteAllBytes(DbPath, newContent);
    }

    /// <summary>
    /// Grace lookup with no grace-license filter: only isStartGrace narrows the match.
    /// </summary>
    private XElement GetFeatureElement(string featureName, string featureVersion, string baseProductName, bool isStartGrace)
    {
        return GetFeatureElement(featureName, featureVersion, baseProductName, null, isStartGrace);
    }

    /// <summary>
    /// True only for iIa "1"; a missing element gives false.
    /// </summary>
    private bool IsAvailableGraceElement(XElement xElement)
    {
        if (xElement != null)
        {
            return xElement.Value == 1.ToString();
        }
        return false;
    }

    /// <summary>
    /// True for any iIa other than "0", such as "1" or "2"; a missing element gives false.
    /// </summary>
    private bool IsGraceElement(XElement xElement)
    {
        if (xElement != null)
        {
            return xElement.Value != 0.ToString();
        }
        return false;
    }

    /// <summary>
    /// True only for iIa "0"; a missing element gives false, so a record without iIa never passes
    /// any grace filter.
    /// </summary>
    private bool IsNotAvailableGraceElement(XElement xElement)
    {
        if (xElement != null)
        {
            return xElement.Value == 0.ToString();
        }
        return false;
    }

    private XElement GetFeatureElement(string featureName, string featureVersion, string baseProductName,
        bool? isGraceLicense, bool isStartGrace)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElement");
        // The predicate is checked in order: isStartGrace wants iIa "1", else a non-null
        // isGraceLicense selects grace or non-grace records, else the first match is taken. For
        // example, isGraceLicense false with isStartGrace false matches only iIa "0".
        var xElement = GetFeatureElements(featureName, featureVersion, baseProductName).FirstOrDefault(ftr =>
        {
            var graceInfo = ftr.Element("iIa");
            if (isStartGrace)
            {
                return IsAvailableGraceElement(graceInfo);
            }

            if (isGraceLicense != null)
            {
                return (bool)isGraceLicense ? IsGraceElement(graceInfo) : IsNotAvailableGraceElement(graceInfo);
            }

            return true;
        });

        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElement", false);
        return xElement;
    }

    /// <summary>
    /// First record matching name, version and base product name, with no grace filtering.
    /// </summary>
    private XElement GetFeatureElement(string featureName, string featureVersion, string baseProductName)
    {
        return GetFeatureElements(featureName, featureVersion, baseProductName).FirstOrDefault();
    }

    private XElement GetFeatureElement(string featureId)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElementById");
        // Exact string comparison, so "05" does not match "5"; every ftr needs an ftrid element.
        var xElement = xDocument.Descendants("ftrs").Descendants("ftr").FirstOrDefault(ftr => ftr.Element("ftrid").Value == featureId);
        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElementById", false);
        return xElement;
    }

    private IEnumerable<XElement> GetFeatureElements(string featureName, string featureVersion,
        string baseProductName)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElements");
        // An empty list is returned directly when the store has no feature records.
        IEnumerable<XElement> ftrInfo = new List<XElement>();
        var feature = xDocument.Descendants("ftrs").Descendants("ftr");
        if (!feature.Any())
        {
            Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElements", false);
            return ftrInfo;
        }
        // Evaluated lazily, so the document is queried again each time the result is enumerated. A
        // null baseProductName matches nothing, because an element's Value is never null, and
        // records without bpnm never match.
        ftrInfo = feature.Where(ftr =>
        {
            var ftrName = ftr.Element("ftrnm");
            var featureVer = ftr.Element("ftrv");
            var baseProductVer = ftr.Element("bpnm");
            return ftrName != null && ftrName.Value.Equals(featureName) &&
                   featureVer != null && featureVer.Value == featureVersion && (baseProductVer != null && baseProductVer.Value == baseProductName);
        });

        Logger.MethodLog(logWriter, "XmlDataAccess.GetFeatureElements", false);
        return ftrInfo;
    }

    /// <summary>
    /// Same matching rule as GetFeatureElements, except the third key is pdn instead of bpnm, and
    /// only the first match is returned.
    /// </summary>
    private XElement GetLegacyFeatureElement(string featureName, string featureVersion, string oldProductName)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetLegacyFeatureElement");
        XElement ftrInfo = null;
        if (xDocument.Descendants("ftrs").Descendants("ftr").ToList().Any())
        {
            ftrInfo = xDocument.Descendants("ftrs").Descendants("ftr")
                .FirstOrDefault(ftr =>
                {
                    var ftrName = ftr.Element("ftrnm");
                    var featureVer = ftr.Element("ftrv");
                    var baseProductVer = ftr.Element("pdn");
                    return ftrName != null && ftrName.Value.Equals(featureName) &&
                           featureVer != null && featureVer.Value == featureVersion && (baseProductVer != null && baseProductVer.Value == oldProductName);
                });
        }
        Logger.MethodLog(logWriter, "XmlDataAccess.GetLegacyFeatureElement", false);
        return ftrInfo;
    }

    /// <summary>
    /// Finds the first license record whose ftrid text equals featureId; records without ftrid are
    /// skipped.
    /// </summary>
    private XElement GetLegacyFeatureElement(string featureId)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetLegacyFeatureElement");
        XElement ftrInfo = null;
        if (xDocument.Descendants("ftrlcs").Descendants("ftrlc").ToList().Any())
        {
            ftrInfo = xDocument.Descendants("ftrlcs").Descendants("ftrlc")
                .FirstOrDefault(ftr =>
                {
                    var ftrId = ftr.Element("ftrid");
                    return ftrId != null && ftrId.Value == featureId.ToString();
                });
        }

        Logger.MethodLog(logWriter, "XmlDataAccess.GetLegacyFeatureElement", false);
        return ftrInfo;
    }

    /// <summary>
    /// Unlike GetAllFeatureLicenses, this does not catch exceptions, does not map status 7 to 6,
    /// and does not read bpdnm. Every ftrlc must have an ftrid.
    /// </summary>
    private List<FeatureLicenses> GetFeatureLicenses(int featureId)
    {
        Logger.MethodLog(logWriter, "XMLDataAccess.GetFeatureLicenses");
        var featureLicenseList = xDocument.Descendants("ftrlcs").Descendants("ftrlc")
            .Where(ftr => ftr.Element("ftrid").Value == featureId.ToString()).Select(feature => new FeatureLicenses
            {
                FeatureId = (string)feature.Element("ftrid"),
                BaseProductName = (string)feature.Element("bpnm"),
                BaseProductVersion = (string)feature.Element("bpv"),
                License = (string)feature.Element("lc"),
                ActivationId = (string)feature.Element("ad"),
                ActivationSource = (string)feature.Element("ats"),
                LicenseStatus = (LicenseStatus)(int)feature.Element("lcs"),
                ActivatedOn = string.IsNullOrEmpty(feature.Element("aon").Value) ? 0 : double.Parse(feature.Element("aon").Value, CultureInfo.InvariantCulture),
                ExpiredOn = string.IsNullOrEmpty(feature.Element("eon").Value) ? 0 : double.Parse(feature.Element("eon").Value, CultureInfo.InvariantCulture),
                DeactivatedOn = string.IsNullOrEmpty(feature.Element("don").Value) ? 0 : double.Parse(feature.Element("don").Value, CultureInfo.InvariantCulture),
                AomsOrderNumber = (string)feature.Element("aoms") ?? string.Empty,
                EnvironmentId = (string)feature.Element("env") ?? string.Empty,
                LicenseTime = (string)feature.Element("lt") ?? string.Empty,
                ProductKeyPartial = (string)feature.Element("pkp") ?? string.Empty,
                RequestorId = (string)feature.Element("rqstr") ?? string.Empty,
                Sku = (string)feature.Element("sku") ?? string.Empty,
                LicensingMethod = (string)feature.Element("lm") ?? string.Empty,
            }).ToList();
        Logger.MethodLog(logWriter, "XMLDataAccess.GetFeatureLicenses", false);
        return featureLicenseList;
    }

    /// <summary>
    /// Returns 0 for an empty store; every ftrid must parse as an int, or the cast throws.
    /// </summary>
    private int GetMaxFeatureId()
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.GetMaxFeatureid");
        var maxVal = 0;
        var featureElements = xDocument.Descendants("ftrs").Descendants("ftr");
        if (featureElements.Any())
        {
            maxVal = featureElements.Max(x => (int)x.Element("ftrid"));
        }

        Logger.MethodLog(logWriter, "XmlDataAccess.GetMaxFeatureid", false);
        return maxVal;
    }

    /// <summary>
    /// Stored NotStarted or InGrace values are returned unchanged. Otherwise a feature with no
    /// license history gets NotAllowed, and one with history gets InGrace only if at least one of
    /// its license records has status Uninstalled.
    /// </summary>
    private int IsGraceAllowed(int featureId, int graceAllowed, bool isLicenseHistory)
    {
        //Grace initailized information already exist in the db
        if (graceAllowed == (int)FeatureGracePeriod.NotStarted || graceAllowed == (int)FeatureGracePeriod.InGrace)
        {
            return graceAllowed;
        }

        if (!isLicenseHistory)
        {
            return (int)FeatureGracePeriod.NotAllowed;
        }

        //Same feature was there in history then check for its licenses if allowed to have grace period or not
        var featureLicenseData = GetFeatureLicenses(featureId);

        if (featureLicenseData != null)
        {
            //Features has at least one uninstalled license, so Grace Allowed
            if (featureLicenseData.Any(lc => lc.LicenseStatus == LicenseStatus.Uninstalled))
            {
                return (int)FeatureGracePeriod.InGrace;
            }
        }
        return (int)FeatureGracePeriod.NotAllowed;
    }

    /// <summary>
    /// A missing or zero-length file is replaced by a fresh skeleton before parsing. An
    /// XmlException whose message is exactly "Root element is missing." means the decoded content
    /// was empty, so the store is recreated and parsed again. Other XML errors, a missing file and
    /// any other exception are logged and swallowed, leaving xDocument as it was.
    /// </summary>
    private void LoadLicenseStore()
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.LoadLicenseStore");
        try
        {
            if (!File.Exists(DbPath) || File.ReadAllBytes(DbPath).Length.Equals(0))
            {
                CreateLicenseStore();
            }

            InitializeXDocument();
        }
        catch (XmlException ex)
        {
            Logger.Warning(logWriter, "XmlDataAccess.LoadLicenseStore", ex.StackTrace);
            if (ex.Message == "Root element is missing.")
            {
                CreateLicenseStore();
                InitializeXDocument();
            }
        }
        catch (FileNotFoundException)
        {
            Logger.Warning(logWriter, "XmlDataAccess.LoadLicenseStore", Resource.ERROR_LICENSE_STORE_NOT_FOUND);
        }
        catch (Exception ex)
        {
            Logger.Error(logWriter, "XmlDataAccess.LoadLicenseStore", ex.StackTrace);
        }
        Logger.MethodLog(logWriter, "XmlDataAccess.LoadLicenseStore", false);
    }

    /// <summary>
    /// Reads the file, unprotects the bytes, decodes them as UTF-8 and parses the result, replacing
    /// the in-memory document.
    /// </summary>
    private void InitializeXDocument()
    {
        xDocument = XDocument.Parse(System.Text.Encoding.UTF8.GetString(EvvedorSecurity.Unprotect(File.ReadAllBytes(DbPath))));
    }

    /// <summary>
    /// A record that matches all four keys and has Ilh 1 is kept and only stamped with uion, giving
    /// Deregister. Otherwise every record matching name, version and base product name with Ilh 0
    /// is deleted and the file saved, giving Remove. The deletion filter does not compare bpv.
    /// </summary>
    private FeatureUnregisterStatus RemoveFeatureElement(string baseProductName, string baseProductVersion, string featureName, string featureVersion)
    {
        Logger.MethodLog(logWriter, "XmlDataAccess.RemoveFeatureElement");
        //check for the given feature in the LicenseDb that is kept in the license history
        var featureToDeregister = xDocument.Descendants("ftrs").Descendants("ftr")
            .Where(ftr =>
            {
                var ftrName = ftr.Element("ftrnm");
                var featureVer = ftr.Element("ftrv");
                var baseProductVer = ftr.Element("bpnm");
                var basePrdVer = ftr.Element("bpv");
                var isLicHist = ftr.Element("Ilh");

                // Records without Ilh are skipped; bpnm and bpv are read without a null check, and
                // Ilh must be numeric for Convert.ToInt32.
                return isLicHist != null && (ftrName != null && featureVer != null && ftrName.Value.Equals(featureName) &&
                                             featureVer.Value == featureVersion && baseProductVer.Value.Equals(baseProductName) &&
                                             basePrdVer.Value == baseProductVersion && Convert.ToInt32(isLicHist.Value) == 1);
            })
            .ToList();
        if (featureToDeregister.Any())
        {
            // GetFeature and AddFeatureDeregistration each look the record up again by name,
            // version and base product name, so the uion stamp goes on the first such record,
            // whatever its bpv.
            var featureInfo = GetFeature(featureName, featureVersion, baseProductName);
            AddFeatureDeregistration(featureInfo);
            Logger.Info(logWriter, "XmlDataAccess.RemoveFeatureElement", string.Format(Resource.FEATURE_DEREGISTERED, featureName, featureVersion));
            Logger.MethodLog(logWriter, "XmlDataAccess.RemoveFeatureElement", false);
            return FeatureUnregisterStatus.Deregister;
        }
        else
        {
            xDocument.Descendants("ftrs")
                .Descendants("ftr")
                .Where(ftr =>
                {
                    var ftrName = ftr.Element("ftrnm");
                    var featureVer = ftr.Element("ftrv");
                    var baseProductVer = ftr.Element("bpnm");
                    var isLicHist = ftr.Element("Ilh");

                    return isLicHist != null && (ftrName != null && featureVer != null && ftrName.Value.Equals(featureName) &&
                                                 featureVer.Value == featureVersion && baseProductVer.Value == baseProductName && Convert.ToInt32(isLicHist.Value) == 0);
                })
                .Remove();

            SaveDataInEncryptedFormat(xDocument, DbPath);
            Logger.Info(logWriter, "XmlDataAccess.RemoveFeatureElement", string.Format(Resource.FEATURE_HAS_BEEN_REMOVED, featureName, featureVersion));
            Logger.MethodLog(logWriter, "XmlDataAccess.RemoveFeatureElement", false);
            return FeatureUnregisterStatus.Remove;
        }
    }

    /// <summary>
    /// Rewrites the whole file on every call; XDocument.ToString writes indented XML without the
    /// declaration.
    /// </summary>
    private void SaveDataInEncryptedFormat(XDocument document, string filePath)
    {
        File.WriteAllBytes(filePath, EvvedorSecurity.Protect(System.Text.Encoding.UTF8.GetBytes(document.ToString())));
    }

    public bool UpdateConnectedCount(string featureName, string featureVersion, int consumedDeviceCount)
    {
        // Get the feature based on the passed featurename, featureversion & record its featureid
        var featureId = GetAllFeatures().FirstOrDefault(ftr => ftr.Name == featureName &&
                                                               ftr.Version == featureVersion && ftr.IsStackableLicense == true);
        if (featureId != null)
        {
            try
            {
                var featureElement = GetFeatureElement(featureId.FeatureId);
                if (featureElement != null)
                {
                    var connectedCount = featureElement.Element("conncnt");
                    if (connectedCount != null)
                    {
                        connectedCount.Value = consumedDeviceCount.ToString();
                    }
                    else
                    {
                        featureElement.Add(new XElement("conncnt", consumedDeviceCount));
                    }
                }
                // The file is saved and true returned even when no element with that id was found.
                SaveDataInEncryptedFormat(xDocument, DbPath);
                return true;

            }
            catch (Exception ex)
            {
                // Exceptions are logged, and the method returns false as it does when no stackable
                // feature matches.
                logWriter.LogError(" Error occur at UpdateConnectedCount: " + ex.Message);
            }
        }
        return false;
    }

}
