/*
 * Lazily turns one package feature's device-info XML and image list into read-only device
 * properties such as model name, device roles, buses, I/O ports and supported classes. The
 * constructor sets up a lazy cache for each property. The cache for the info document is created
 * first, and every device-level cache reads the "Device" child of that document. Some caches are
 * forced during construction: passing DeviceNode as an argument, and reading the port type, both
 * do this. So the info and device caches must be assigned before anything reads them. Equality,
 * hashing and ToString are all based only on the model name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Xml;
using SolreTra.Tools.Garvevex.Classes;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public class DeviceModel : ModelBase
    {
        // private update safeties
        private LazyCache<List<BusModel>, IEnumerable<BusModel>>                buses;
        private LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>          ioPorts;
        private LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>          inputPorts;
        private LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>          outputPorts;

        private LazyCache<SupportedClassesModel>                                supportedClasses;

        private LazyCache<bool?>                                                n2Enabled;
        private LazyCache<bool?>                                                realTimeClockEnabled;
        private LazyCache<bool?>                                                intrinsicAlarmingSupported;

        private LazyCache<string>                                               modelName;
        private LazyCache<EnumWithSet>                                          model;

        private LazyCache<string>                                               displayName;
        private LazyCache<string>                                               description;
        private LazyCache<EnumWithSet>                                          regionCategory;
        private LazyCache<int?>                                                 acsVersion;
        private LazyCache<int?>                                                 dmcsVersion;
        private LazyCache<EnumWithSet>                                          addLocalDisplayBehavior;

        private LazyCache<int?>                                                 maxBACoidCount;
        private LazyCache<int?>                                                 maxSimulationRecordCount;
        private LazyCache<long?>                                                maxSimulationObjectMemory;

        private LazyCache<EnumWithSet>                                          deviceType;
        private LazyCache<EnumWithSet>                                          classWhenRoot;
        private LazyCache<EnumWithSet>                                          classWhenChild;
        private LazyCache<EnumWithSet>                                          portType;

        private LazyCache<bool>                                                 canBeRootDevice;
        private LazyCache<bool>                                                 canBeParentDevice;
        private LazyCache<bool>                                                 canBeChildDevice;
        private LazyCache<bool>                                                 canBeDisplayDevice;
        private LazyCache<bool>                                                 supportsDisablingHardwareOutputsOnStartup;

        /// <summary>
        /// The device cache holds the info document's "Device" child, and the info cache holds the
        /// parsed XML root. Both are null when the info file is absent or unreadable.
        /// </summary>
        private LazyCache<DomNode>                                              device;
        private LazyCache<DomNode>                                              info;
        private LazyCache<bool>                                                 isGenericInterface;

        public string Guid { get; private set; }

        public IEnumerable<BusModel> Buses => buses.Value;
        public IEnumerable<IOPortModel> IOPorts => ioPorts.Value;
        public IEnumerable<IOPortModel> InputPorts => inputPorts.Value;
        public IEnumerable<IOPortModel> OutputPorts => outputPorts.Value;

        public SupportedClassesModel SupportedClasses => supportedClasses.Value;

        public bool? N2Enabled => n2Enabled.Value;
        public bool? RealTimeClockEnabled => realTimeClockEnabled.Value;
        /// <summary>
        /// The element is optional: when it is missing or empty, the real-time clock flag is
        /// returned instead.
        /// </summary>
        public bool? IntrinsicAlarmingSupported => intrinsicAlarmingSupported?.Value ?? RealTimeClockEnabled;

        public string ModelName => modelName.Value;
        /// <summary>
        /// Returns Invalid when the "Model" element is missing. Otherwise it maps the parsed enum
        /// member onto the model name set.
        /// </summary>
        public FieldControllerModelNameSet Model => model.Value == null
            ? FieldControllerModelNameSet.Invalid
            : model.Value.MemberAs<FieldControllerModelNameSet>();

        public string DisplayName => displayName.Value;
        public string Description => description.Value;
        public EnumWithSet RegionCategory => regionCategory.Value;
        public int? ACSVersion => acsVersion.Value;
        public int? DMCSVersion => dmcsVersion.Value;
        /// <summary>
        /// Defaults to DoNotAdd when the package gives no "AddLocalDisplayBehavior" element.
        /// </summary>
        public AddLocalDisplayBehaviorSet AddLocalDisplayBehavior => addLocalDisplayBehavior.Value == null ? AddLocalDisplayBehaviorSet.DoNotAdd : addLocalDisplayBehavior.Value.MemberAs<AddLocalDisplayBehaviorSet>();

        public int? MaxBACoidCount => maxBACoidCount.Value;
        public int? MaxSimulationRecordCount => maxSimulationRecordCount.Value;
        public long? MaxSimulationObjectMemory => maxSimulationObjectMemory.Value;

        public ToolDeviceTypeSet DeviceType => deviceType.Value.MemberAs<ToolDeviceTypeSet>();
        public ClassSet? ClassWhenRoot => classWhenRoot.Value?.MemberAs<ClassSet>();
        public ClassSet? ClassWhenChild => classWhenChild.Value?.MemberAs<ClassSet>();
        public PortTypeSet PortType => portType.Value.MemberAs<PortTypeSet>();
        public bool CanBeRootDevice => canBeRootDevice.Value;
        public bool CanBeParentDevice => canBeParentDevice.Value;
        public bool CanBeChildDevice => canBeChildDevice.Value;
        public bool CanBeDisplayDevice => canBeDisplayDevice.Value;
        public bool SupportsDisablingHardwareOutputsOnStartup => supportsDisablingHardwareOutputsOnStartup.Value;

        protected DomNode DeviceNode => device.Value;

        public long PackageTimestamp { get; private set; }
        /// <summary>
        /// Only the AAC behavior yields a display model; all other values give null. The display's
        /// prefix follows the controller's: a model name beginning with "FX-" gives "FX-DIS1710-0",
        /// and any other gives "MS-DIS1710-0".
        /// </summary>
        public string DefaultDisplayDeviceModel => AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.AAC
            ? ModelName.StartsWith("FX-") ? "FX-DIS1710-0" : "MS-DIS1710-0"
            : null;

        public bool IsGenericInterface => isGenericInterface.Value;

        /// <summary>
        /// An iterator, so the builds file is opened only when enumeration starts, closed when it
        /// ends or is disposed, and reopened on every new enumeration.
        /// </summary>
        public IEnumerable<Image> Images
        {
            get
            {
                var imagesDirectory = Feature.Contents[PackageConstants.Features.DeviceInfo.ImagesPath] as DirectoryEntry<ReadableFileEntry>;
                var imageBuildsFile = imagesDirectory[PackageConstants.Features.DeviceInfo.ImageBuildsFile] as ReadableFileEntry;
                using (var stream = imageBuildsFile.OpenFile())
                using (var sr = new StreamReader(stream, System.Text.Encoding.UTF8))
                {
                    string line = sr.ReadLine();
                    while (line != null)
                    {
                        // Lines with no '=' are skipped rather than treated as errors.
                        if (line.Contains("="))
                        {
                            // The split has a count of 2, so only the first '=' separates the file
                            // name from the value. For example, "a.img = 1=2" yields the entry
                            // "a.img" and the value "1=2". The file name is looked up in the same
                            // images directory.
                            var splitLine = line.Split(new[] { '=' }, 2);
                            yield return new Image(imagesDirectory[splitLine[0].Trim()] as ReadableFileEntry, splitLine[1].Trim());
                        }
                        line = sr.ReadLine();
                    }
                }
            }
        }

        private DomNode Info => info.Value;

        /// <summary>
        /// Returns null when the info file entry is missing. A fallback that returns null is also
        /// passed to Helpers.OnFailure.
        /// </summary>
        private DomNode ReadInfo() => Helpers.OnFailure(() =>
        {
            var infoFile = Feature.Contents[PackageConstants.Features.DeviceInfo.InfoXmlPath] as ReadableFileEntry;
            if (infoFile == null) return null;
            using (var stream = infoFile.OpenFile())
            {
                return XmlProcessor.Read(stream);
            }
        }, () => null);

        internal DeviceModel(Classes.Classes classData, Feature feature) : base(feature)
        {
            // The timestamp and GUID are read eagerly, unlike the lazily cached XML values.
            PackageTimestamp = Feature.Timestamp;

            // The GUID is set only when the identifier has a unique "guid" key. It is upper-cased
            // so GUIDs match regardless of the package's casing.
            if (Feature.PackageIdentifier.HasUniqueKey("guid"))
            {
                Guid = Feature.PackageIdentifier["guid", true].First().ToUpperInvariant();
            }

            // The info cache must be assigned before anything reads Info or DeviceNode. The device
            // cache picks the first "Device" child, or null.
            info = new LazyCache<DomNode>(() => ReadInfo());
            device = new LazyCache<DomNode>(() =>
                Info?.Content.Where(n => n.Name == "Device").FirstOrDefault());

            // This list utilizes fields from before. Do not move this LazyCache.
            canBeParentDevice = CreateLazyCachedBool(DeviceNode, "CanBeParentDevice");
            // These calls evaluate the DeviceNode property as an argument, so they force the info
            // file to be read and parsed right here in the constructor.
            canBeDisplayDevice = CreateLazyCachedBool(DeviceNode, "CanBeDisplayDevice");

            supportsDisablingHardwareOutputsOnStartup = CreateLazyCachedBool(DeviceNode, "HardwareDisableCapability");
            portType = CreateLazyCachedEnumWithSet(DeviceNode, "PortType");

            // A class is kept only if the class data knows it. An unknown ClassWhenRoot becomes
            // null, which in turn makes CanBeRootDevice false.
            classWhenRoot = new LazyCache<EnumWithSet>(() =>
            {
                var result = NodeToEnum(DeviceNode.Content.Where(n => n.Name == "ClassWhenRoot").FirstOrDefault());
                if (result == null) return null;
                return classData.Contains((ClassSet)result.Member.Member) ? result : null;
            });
            classWhenChild = new LazyCache<EnumWithSet>(() =>
            {
                var result = NodeToEnum(DeviceNode.Content.Where(n => n.Name == "ClassWhenChild").FirstOrDefault());
                if (result == null) return null;
                return classData.Contains((ClassSet)result.Member.Member) ? result : null;
            });

            // Root capability needs both a known root class and a "CanBeRootDevice" element whose
            // text converts to true (false is the fallback). A missing element gives false.
            canBeRootDevice = new LazyCache<bool>(() =>
            {
                if (!ClassWhenRoot.HasValue) return false;
                var node = DeviceNode.Content.Where(n => n.Name == "CanBeRootDevice").FirstOrDefault();
                if (node == null) return false;
                return node.Content.Text.ToBoolean(false);
            });

            // Child capability follows the same rule as root capability, using ClassWhenChild and
            // the "CanBeChildDevice" element.
            canBeChildDevice = new LazyCache<bool>(() =>
            {
                if (!ClassWhenChild.HasValue) return false;
                var node = DeviceNode.Content.Where(n => n.Name == "CanBeChildDevice").FirstOrDefault();
                if (node == null) return false;
                return node.Content.Text.ToBoolean(false);
            });

            // This list is filled now, not lazily. Reading portType.Value here forces the port
            // type, and for native ports also the root and child classes. The ioPorts cache
            // captures the list in its closure.
            var validPortAttributes = new List<AttributeSet>();
            if (portType.Value != null && PortType == PortTypeSet.Native)
            {
                if (ClassWhenRoot.HasValue)
                {
                    // The valid attributes are the property ids of the root class and of the child
                    // class, so a native port may map to a property of either class.
                    validPortAttributes.AddRange(classData.GetProperties(ClassWhenRoot.Value).Select(p => p.Id.Value));
                }
                if (ClassWhenChild.HasValue)
                {
                    validPortAttributes.AddRange(classData.GetProperties(ClassWhenChild.Value).Select(p => p.Id.Value));
                }
            }

            // Buses are stored in document order and exposed sorted by bus number. The list is
            // null when there is no info document.
            buses = new LazyCache<List<BusModel>, IEnumerable<BusModel>>
            (
                () => Info?.Content.Where(n => n.Name == "Bus").Select(n => new BusModel(n, Feature)).ToList(),
                t => t.OrderBy(k => k.Number)
            );

            ioPorts = new LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>
            (
                () =>
                {
                    var ports = Info?.Content.Where(n => n.Name == "IOPort").Select(i => new IOPortModel(this, i, Feature));
                    if (ports == null) return null;
                    // For native port types, a port is kept only if it has a property and that
                    // property is in the valid attribute list; ports without a property are
                    // dropped. For other port types every port is kept. The result is sorted by
                    // the port type's integer value, then by port number.
                    return ports.Where(m => PortType == PortTypeSet.Native ? m.Property.HasValue ? validPortAttributes.Contains(m.Property.Value) : false : true)
                        .OrderBy(k => (int)k.Type).ThenBy(k => k.Number).ToList();
                },
                t => t.Select(k => k)
            );
            // Input and output ports are filtered from the already sorted IOPorts, so they keep
            // its order.
            inputPorts = new LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>
            (
                () => IOPorts.Where(io => io.Type == IOPortTypeSet.Input).ToList(),
                t => t.Select(k => k)
            );
            outputPorts = new LazyCache<List<IOPortModel>, IEnumerable<IOPortModel>>
            (
                () => IOPorts.Where(io => io.Type == IOPortTypeSet.Output).ToList(),
                t => t.Select(k => k)
            );

            // Null when the info document or its "SupportedClasses" element is missing.
            supportedClasses = new LazyCache<SupportedClassesModel>(() =>
            {
                var node = Info?.Content.Where(n => n.Name == "SupportedClasses").FirstOrDefault();
                if (node == null) return null;
                return new SupportedClassesModel(node, Feature);
            });

            n2Enabled = CreateLazyCachedNullableBool(DeviceNode, "N2Enabled");
            realTimeClockEnabled = CreateLazyCachedNullableBool(DeviceNode, "RealTimeClockEnabled");
            intrinsicAlarmingSupported = CreateLazyCachedNullableBool(DeviceNode, "IntrinsicAlarmingSupported");

            modelName = CreateLazyCachedString(DeviceNode, "ModelName");
            model = CreateLazyCachedEnumWithSet(DeviceNode, "Model");

            displayName = CreateLazyCachedString(DeviceNode, "DisplayName");
            description = CreateLazyCachedString(DeviceNode, "Description");
            regionCategory = CreateLazyCachedEnumWithSet(DeviceNode, "RegionCategory");
            acsVersion = CreateLazyCachedNullableInt(DeviceNode, "ACSVersion");
            dmcsVersion = CreateLazyCachedNullableInt(DeviceNode, "DMCSVersion");
            addLocalDisplayBehavior = CreateLazyCachedEnumWithSet(DeviceNode, "AddLocalDisplayBehavior");

            maxBACoidCount = CreateLazyCachedNullableInt(DeviceNode, "MaxBACoidCount");
            maxSimulationRecordCount = CreateLazyCachedNullableInt(DeviceNode, "MaxSimulationRecordCount");
            maxSimulationObjectMemory = CreateLazyCachedNullableLong(DeviceNode, "MaxSimulationObjectMemory");

            deviceType = CreateLazyCachedEnumWithSet(DeviceNode, "DeviceType");

            // Defaults to false when the "IsGenericInterface" element is missing. Otherwise it
            // converts the element's text, with false as the fallback.
            isGenericInterface = new LazyCache<bool>(() =>
            {
                var node = DeviceNode.Content.Where(n => n.Name == "IsGenericInterface").FirstOrDefault();
                if (node == null) return false;
                return node.Content.Text.ToBoolean(false);
            });
        }

        /// <summary>
        /// Two device models are equal when their model names are equal, whatever package, GUID or
        /// timestamp they came from.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            DeviceModel model = obj as DeviceModel;
            // The cast makes this call the overloaded == operator, which returns true here when
            // the as-cast produced null, including for objects of other types.
            if ((DeviceModel)null == model) return false;
            return this.ModelName == model.ModelName;
        }

        /// <summary>
        /// Hashes only the model name, to stay consistent with Equals. A null model name
        /// contributes 0, so the hash is then just the constant term.
        /// </summary>
        public override int GetHashCode() => unchecked(17 * 486187739) + (this.ModelName?.GetHashCode() ?? 0);

        public static bool operator ==(DeviceModel a, DeviceModel b)
        {
            // Casting to object compares references, which avoids calling this operator again. The
            // same reference, or two nulls, counts as equal.
            if ((object)a == (object)b) return true;
            // Exactly one null operand means not equal. Otherwise the comparison falls through to
            // the model-name comparison in Equals.
            if ((object)a == null || (object)b == null) return false;
            return a.Equals(b);
        }

        public static bool operator !=(DeviceModel a, DeviceModel b) => !(a == b);

        public override string ToString() => ModelName;
    }
}
