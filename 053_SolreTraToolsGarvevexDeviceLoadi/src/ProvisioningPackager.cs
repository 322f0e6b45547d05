using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.Modeling.Control;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Packaging.Licensing;
using SolreTra.Tools.Switchboard;
using SolreTra.Tools.SmartEquipment.SEPack;
using Microsoft.Extensions.Logging;
using Bus = SolreTra.Tools.Switchboard.Bus;

namespace SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning
{
    public sealed class ProvisioningPackager
    {
        List<DeviceImageFeature> _ImageFeatures;
        List<ProvisioningResource> _Resources;
        const string FilePushCapability = "download";

        internal HashSet<string> IomModels = new HashSet<string>();
        internal HashSet<string> OnlineModels = new HashSet<string>();
        internal HashSet<InterfaceIdentifier> SabdiInterfaces = new HashSet<InterfaceIdentifier>();
        IControlDataCache DataCache;
        Func<DeviceInfoFeature, bool> _OnlineDeviceFilter = BackgroundDownloadDisplaysFilter;
        ILicenseSource Licenses;
        ILogger Log;

        public ProvisioningPackager(IControlDataCache dataCache, ILicenseSource licenseSource, ILoggerFactory loggerFactory)
        {
            DataCache = dataCache;
            Licenses = licenseSource;
            Log = loggerFactory.CreateLogger<ProvisioningPackager>();
        }

        #region Public Methods
        public void AddFromCaf(Caf caf)
        {
            if (caf == null)
                throw new ArgumentNullException(nameof(caf));

            var saBus = caf.Device.SensorActuatorBus;

            if (saBus == null)
                return;

            ResetImageFeaturesCache();

            foreach (var child in saBus.Devices)
            {
                var iomType = child.Object.Properties[Constants.AttributeSet.ModelName].AsString().Value;

                if (!child.Points.Any())
                {
                    if (!iomType.EndsWith("-DIS1710-0"))
                        Log.LogInformation("Skipped {Device}({Instance}) because it didn't map any points", child.Object.Properties[Constants.AttributeSet.Name].AsString().Value, child.Object.Instance);
                }
                else if (child.IsGenericInterface)
                {
                    if (child.GenericInterface.InterfaceModel == null)
                    {
                        Log.LogInformation("Generic Interface: Skipped {Interface}:{Revision} because no device interface model/package was available", child.GenericInterface.InterfaceName, child.GenericInterface.InterfaceRevision);
                        continue;
                    }

                    var id = new InterfaceIdentifier(child.GenericInterface.InterfaceName, (uint)child.GenericInterface.InterfaceRevision);

                    if (!SabdiInterfaces.Contains(id))
                    {
                        Log.LogInformation("Adding SABDI candidate {Interface}", id);
                        SabdiInterfaces.Add(id);
                    }
                }
                else if (child.Model == null)
                {
                    Log.LogInformation("Other SA Device: Skipped {Device}({ClassId}:{Instance}) because no device model/package was available", child.Object.Properties[Constants.AttributeSet.ModelName]?.AsString().Value, child.Object.ClassId, child.Object.Instance);

                    // not handling custom sa devices
                    continue;
                }
                else if (child.Model.DeviceType == Constants.ToolDeviceTypeSet.Controller)
                {
                    Log.LogInformation("Adding IOM candidate {Model}", child.Model.ModelName);
                    IomModels.Add(child.Model.ModelName);
                }
            }
        }

#if SABUS_ONLINE_PROVISIONING // Out of the build: these two need a later DeviceMessaging (provisioner states Unsupported/Provisioned/Satisfied/Alternate, batch reads) and control data cache that no part holds; their calls in 051 DevicePlan are out with them.
        /// <summary>
        /// Collects model names reported live by the device; devices whose provisioner state is
        /// Unsupported are dropped at once. The set only grows here, so repeated calls accumulate
        /// models across devices.
        /// </summary>
        public async Task AddFromOnline(Bus bus, AbstractDevice device, CancellationToken? cancellationToken)
        {
            if (bus == null)
                throw new ArgumentNullException(nameof(bus));

            // Any cached feature list was built from the old candidate sets, so it must be rebuilt
            // after they change.
            ResetImageFeaturesCache();

            var list = await bus.Submit(new GetSABusStatus(device), cancellationToken);
            OnlineModels.UnionWith(list.Where(d => d.ProvisionerState != SubordinateDeviceProvisionerState.Unsupported).Select(d => d.ModelName));
        }

        /// <summary>
        /// Calculates whether anything provisionable (on SA-Bus or IP) is not currently provisioned
        /// </summary>
        public async Task<bool> CalculateNecessity(Bus bus, AbstractDevice device, CancellationToken? cancellationToken)
        {
            // The function-block read is started before the SA-Bus status query and only awaited
            // later, so both requests can be in flight at the same time.
            var mr = new GarvevexReference("MyFunctionBlock");
            var task = bus.Submit(new BatchReadPropertiesRequest(mr)
            {
                OID = new GarvevexObjectId(device.DeviceOID, Constants.ToolDeviceTypeSet.FunctionBlock),
                Properties = {new BatchReadProperty {Property = BacnetPropertyIdentifier.PROP_ACTUAL_VALUE, IDList = true}}
            }.AddAdditionalHeader(RoutingHeaders.Versatile), cancellationToken);

            // The SA-Bus status is only checked when online models were collected, so a packager
            // fed from a configuration alone skips straight to the requested resources.
            if (OnlineModels.Any())
            {
                var list = await bus.Submit(new GetSABusStatus(device), cancellationToken);

                foreach (var item in list)
                {
                    // Any state other than Provisioned, Unsupported, Satisfied or Alternate means
                    // an online device still wants an image, and the method returns true at the
                    // first one.
                    if (item.ProvisionerState != SubordinateDeviceProvisionerState.Provisioned)
                    {
                        switch (item.ProvisionerState)
                        {
                            case SubordinateDeviceProvisionerState.Unsupported:
                            case SubordinateDeviceProvisionerState.Satisfied:
                                break;
                            case SubordinateDeviceProvisionerState.Alternate:
                                // A model satisfied by an alternate is dropped from OnlineModels,
                                // which changes both the resource filter below and a later
                                // ImageFeatures build.
                                OnlineModels.Remove(item.ModelName);
                                Log.LogInformation("Removed {Model} from online requests because it was satisfied by alternate", item.ModelName);
                                break;
                            default:
                                Log.LogInformation("Determined a want for {Model} because it has provisionerState {State}", item.ModelName, item.ProvisionerState);
                                return true;
                        }
                    }
                }
            }

            // The function-block request has to finish even when no online models exist; its ID
            // list is the set of resources the controller asks for.
            var data = await task;
            var results = data[BacnetPropertyIdentifier.PROP_ACTUAL_VALUE].Cast<IDataTypeValue>();
            ProvisioningResource[] resources;

            // Each entry is a list whose first element is parsed as a provisioning identifier;
            // entries that do not parse give null and are removed.
            resources = results.Select(list => ProvisioningResource.ParseProvisioningIdentifier(DataTypes.Convert.ToListDataType(list)[0].ToString())).Where(x => x != null).ToArray();

            // filter out resources that belong to devices onlinemodels contains
            if (OnlineModels.Any())
            {
                // A resource whose interface maps to a model already reported online is left out
                // here, so it is not counted twice; one with no image model is dropped too.
                resources = resources.Where(r =>
                {
                    InterfaceIdentifier id;

                    try
                    {
                        id = new InterfaceIdentifier(r.Name, r.Version);
                    }
                    catch (ArgumentOutOfRangeException)
                    {
                        Log.LogWarning("{ResourceText} because we couldn't parse the version ({VersionText}) as a number", r.Text, r.VersionText);
                        return false;
                    }

                    var modelName = DataCache.GetLatestInterfaceImageModel(id);

                    if (modelName == null)
                    {
                        Log.LogInformation("Excluding {Resource} from consideration: no image model found for interface", r.Text);
                        return false;
                    }

                    if (!OnlineModels.Contains(modelName))
                        return true;

                    Log.LogInformation("Completely excluding {Resource} as model {Model} is present online", r.Text, modelName);

                    return false;
                }).ToArray();
            }

            foreach (var resource in resources)
            {
                InterfaceIdentifier iface;

                // The InterfaceIdentifier constructor throws ArgumentOutOfRangeException for a
                // version it cannot take, and that resource is skipped instead of ending the whole
                // check.
                try
                {
                    iface = new InterfaceIdentifier(resource.Name, resource.Version);
                }
                catch (ArgumentOutOfRangeException)
                {
                    Log.LogWarning("{ResourceText} because we couldn't parse the version ({VersionText}) as a number", resource.Text, resource.VersionText);
                    continue;
                }

                var image = DataCache.GetLatestInterfaceImage(iface);

                if (!ValidateFeature(image, resource.Text))
                    continue;

                // Returns true at the first resource that is licensed and would be updated; if
                // none qualify, nothing needs provisioning.
                if (!DataCache.UpdateNeeded(resource.Name, resource.Version, new Version(image.FileVersion)))
                {
                    Log.LogInformation("Excluding {Resource} because it will not be updated as a result of this provisioning", resource.Text);
                    continue;
                }

                Log.LogInformation("Including {Resource} because it was requested and will be updated as a result of this provisioning", resource.Text);

                return true;
            }

            Log.LogInformation("No resources need to be provisioned");

            return false;
        }
#endif

        public void WritePackage(string controllerModelName, Stream targetStream)
        {
            if (controllerModelName == null)
                throw new ArgumentNullException(nameof(controllerModelName));
            if (targetStream == null)
                throw new ArgumentNullException(nameof(targetStream));

            // This creates the object that will write out to your target stream.
            // It is expected to have the ENTIRE applicable package in _MEMORY_ and not on disk (for speed).
            // 1MB is a completely reasonable size bound for intake on an SA-Bus device (post-2012).
            // Something more robust may be required at a later date if we were to push passthrough updates (e.g. TEC)
            using (var package = new SEPackWriter(controllerModelName, 0, "0.0.0.0"))
            {
                // With no image features, a single one-byte dummy file is written, so the package
                // always holds at least one file.
                if (!ImageFeatures.Any())
                {
                    var stream = new MemoryStream(1);
                    stream.WriteByte((Byte)0);
                    stream.Position = 0;

                    package.AddFile("dummyDevice",
                        (uint)0,
                        "0.0.0.0",
                        "file",
                        "bin",
                        stream,
                        0L);
                }
                else
                {
                    foreach (var feature in ImageFeatures)
                    {
                        foreach (var pair in feature.Files)
                        {
                            // Files that have no version are never packaged; Resources applies the
                            // same rule, so the two lists match.
                            if (pair.Value.Version == null)
                            {
                                continue;
                            }

                            var type = FileIDToType(pair.Key);

                            using (var stream = pair.Value.Loader())
                            {
                                package.AddFile(feature.ModelName,
                                    (uint)0,
                                    pair.Value.Version.ToString(),
                                    type,
                                    "bin",
                                    stream,
                                    pair.Value.DataLength);
                            }
                        }
                    }
                }

                // The stream is set back to where it stood before Finish, so the caller can read
                // the package from its start. This requires a seekable stream, such as the one
                // CreateBuffer returns.
                var posn = targetStream.Position;

                package.Finish(targetStream);

                targetStream.Position = posn;
            }
        }
        #endregion //Public Methods

        #region Public Static Methods
        /// <summary>
        /// The package is built in memory; the buffer starts at 1 MB (1024 * 1024 bytes), the size
        /// bound given in WritePackage.
        /// </summary>
        public static Stream CreateBuffer()
        {
            return new MemoryStream(1024 * 1024);
        }

        #endregion

        #region Public Properties
        /// <summary>
        /// This is built lazily from ImageFeatures and cached until one of the Add methods or the
        /// OnlineDeviceFilter setter resets it.
        /// </summary>
        public IEnumerable<ProvisioningResource> Resources
        {
            get
            {
                if (_Resources == null)
                {
                    _Resources = (from feature in ImageFeatures
                                  from file in feature.Files.Values
                                  where feature.ModelName != null && file.Version != null
                                  select new ProvisioningResource(feature.ModelName, 0, file.Version, FileIDToType(file.FileID), "bin")).ToList();

                }

                return _Resources;
            }
        }

        /// <summary>
        /// Built lazily, in order: configuration IOM models and their alternates, then online
        /// models that pass the filter, then SABDI interface images. Duplicate features are skipped
        /// by reference, so the first source wins the position.
        /// </summary>
        IList<DeviceImageFeature> ImageFeatures
        {
            get
            {
                if (_ImageFeatures == null)
                {
                    // start with the IOM candidates

                    _ImageFeatures = new List<DeviceImageFeature>();

                    foreach (var model in IomModels)
                    {
                        var info = DataCache.GetLatestDeviceInfoWithoutVersion(model);

                        if (info != null)
                        {
                            // Alternates that are IOM candidates themselves are left out here,
                            // because the outer loop adds them under their own name.
                            foreach (var name in info.AlternateModelNames)
                            {
                                // don't look up online models here; they're irrelevant
                                if (!IomModels.Contains(name))
                                {
                                    var feature = DataCache.GetLatestDeviceImage(name);

                                    if (ValidateFeature(feature, name))
                                    {
                                        Log.LogInformation("Offline-alternate include: {model} ({feature})", name, feature.Source.Package.Reader.Path);
                                        AddImageFeature(feature);
                                    }
                                }
                            }
                        }

                        var fea = DataCache.GetLatestDeviceImage(model);

                        if (ValidateFeature(fea, model))
                        {
                            Log.LogInformation("Offline include: {model} ({feature})", model, fea.Source.Package.Reader.Path);
                            AddImageFeature(fea);
                        }
                    }

                    // and then online candidates

                    foreach (var model in OnlineModels)
                    {
                        var feature = DataCache.GetLatestDeviceImage(model);

                        if (ValidateFeature(feature, model))
                        {
                            // Online models also need a device-info package and must pass
                            // _OnlineDeviceFilter. The default filter keeps only IP devices that
                            // use background download.
                            var info = DataCache.GetLatestDeviceInfoWithoutVersion(model);

                            if (info == null)
                            {
                                Log.LogInformation("Excluding {Model} as an online device because no device info package was available", model);
                                continue;
                            }
                            else if (!_OnlineDeviceFilter(info))
                            {
                                Log.LogInformation("Excluding {Model} as an online device due to filtering rules", model);
                                continue;
                            }

                            Log.LogInformation("Online include: {model} ({feature})", model, feature.Source.Package.Reader.Path);
                            AddImageFeature(feature);
                        }
                    }

                    // finally sabdi supplied interfaces

                    foreach (var iface in SabdiInterfaces)
                    {
                        var images = DataCache.GetInterfaceRelatedImages(iface);

                        if (!images.Any())
                        {
                            Log.LogInformation("No related images available for {iface}", iface);
                            continue;
                        }

                        foreach (var feat in images)
                        {
                            if (ValidateFeature(feat, iface.ToString()))
                            {
                                Log.LogInformation("{iface}: Including {feature}", iface, feat.Source.Package.Reader.Path);
                                AddImageFeature(feat);
                            }
                        }
                    }
                }

                return _ImageFeatures;
            }
        }

        /// <summary>
        /// This is write-only. Setting it drops the cached features, so the next read applies the
        /// new rule; null is rejected.
        /// </summary>
        public Func<DeviceInfoFeature, bool> OnlineDeviceFilter
        {
            set
            {
                if (value == null)
                    throw new ArgumentNullException();

                ResetImageFeaturesCache();

                _OnlineDeviceFilter = value;
            }
        }
        #endregion //Public Properties

        #region Internal/Private Functions

        public static bool BackgroundDownloadDisplaysFilter(DeviceInfoFeature info)
        {
            return info.UseBackgroundDownload && info.DeviceType == Modeling.Control.DeviceType.IPDevice;
        }

        /// <summary>
        /// Both caches are cleared together, because Resources is derived from ImageFeatures.
        /// </summary>
        void ResetImageFeaturesCache()
        {
            if (_ImageFeatures != null)
                _ImageFeatures = null;

            if (_Resources != null)
                _Resources = null;
        }

        void AddImageFeature(DeviceImageFeature feature)
        {
            // Matching is by reference, so two distinct feature objects for the same model would
            // both be added.
            if (!_ImageFeatures.Contains(feature, ReferenceEqualityComparer<DeviceImageFeature>.Instance))
            {
                _ImageFeatures.Add(feature);
            }
        }

        bool ValidateFeature(DeviceFeature feature, string identifier)
        {
            
            if (feature == null)
            {
                Log.LogInformation("Excluding {FeatureIdentifier} because no image package was available", identifier);
                return false;
            }

            if (feature.ModelName == null)
            {
                Log.LogWarning("Excluding {Package} because it didn't have a Model Name", feature.PackageID);
                
                return false;
            }

            // This blocks on the licence check through .Result. A feature that is not fully
            // Licensed for the "download" capability is excluded.
            if (feature.CheckCapability(FilePushCapability, Licenses).Result != LicenseState.Licensed)
            {
                Log.LogInformation("Excluding {Identifier}/{Package} because license requirement was not fulfilled", identifier, feature.PackageID);
                return false;
            }

            return true;
        }

        /// <summary>
        /// File IDs 1, 2 and 24 get fixed type names; any other ID falls back to the FileOid enum
        /// name, or to its number if the enum has no such member.
        /// </summary>
        string FileIDToType(uint fileID)
        {
            if (fileID == 1)
            {
                return "Boot";
            }

            if (fileID == 2)
            {
                return "Main";
            }

            if (fileID == 24)
            {
                return "Radio";
            }

            return ((FileOid)fileID).ToString();
        }

        #endregion
    }
}
