/*
 * Loads a CAF document from XML and writes it back out in one of three formats. Loading links it
 * to the class cache, translations, validations, fix plugins, device models, signals and system
 * types from installed packages. All three constructors run LoadCaf, which parses the XML and
 * reads the device family, device version and standards version, then uses them to pick package
 * features. A second CAF with the same three values can lend its loaded class data and models.
 * Afterwards Objects, ObjectsState and Cleanup are shared by saving, validation and the two
 * callbacks the object state calls. Upgrade rebuilds a CAF step by step from device version 64 up
 * to 68 by copying its object tree into fresh default CAFs.
 */
using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;
using SolreTra.Tools.Garvevex.Applications.Controllers.PluginFiles;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Objects.UndoRedo;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Garvevex.Plugins.Translations;
using SolreTra.Tools.Garvevex.Plugins.Validations;
using SolreTra.Tools.Garvevex.Useful;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Plugins;
using SolreTra.Tools.Plugins.Files;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using SolreTra.Tools.Useful.Xml;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using ExceptionHelpers = SolreTra.Tools.Garvevex.Applications.Controllers.Helpers;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {

    public partial class Caf : IValidatable {

        #region Constants

        /// <summary>
        /// Matches a reference made of two decimal number groups joined by one dash, anchored at
        /// both ends: "12-3" matches, while "12-3a", "-3" and "12-" do not. LoadCaf tests the ref
        /// attribute with it to find the device object node.
        /// </summary>
        private const string DeviceObjectReferenceRegularExpression = @"^[0-9]+-[0-9]+$";

        #endregion

        #region Fields

        /// <summary>
        /// Attribute name "id" with no namespace. It is used to find property nodes under the
        /// device and control sequence nodes, and to read class and signal ids in signals.xml.
        /// </summary>
        private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");

        /// <summary>
        /// Backing field for Locale. LoadCaf writes it directly, without the setter, because the
        /// setter needs TranslationPlugin and ObjectsState, and neither exists yet at that point of
        /// loading.
        /// </summary>
        private LocaleSet locale;

        /// <summary>
        /// Attribute name "classid" with no namespace. The control sequence node is the one whose
        /// value equals the ControlSequence class id as text.
        /// </summary>
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

        /// <summary>
        /// Loaded from the signals feature, or taken from a matching context CAF. It is an empty
        /// list when the feature or its signals.xml is absent.
        /// </summary>
        private List<Signal> signals;
        /// <summary>
        /// Loaded from the system types feature, or taken from a matching context CAF. It is empty
        /// when the feature or its SystemTypes.xml is absent.
        /// </summary>
        private List<SystemType> systemTypes;
        /// <summary>
        /// Device models built by LoadDeviceModels against ClassData. Device, GetDeviceModel and
        /// its helpers search this list.
        /// </summary>
        private List<DeviceModel> deviceModels;
        /// <summary>
        /// One model per interface name, revision and vendor id, each from the newest matching
        /// package.
        /// </summary>
        private List<GenericInterfaces.GenericInterfaceModel> genericInterfaceModels;
        /// <summary>
        /// Holds one instance of each type in ReflectionCache.FixTypesCache. On-open fixes run
        /// during LoadCaf, on-save fixes are handed to Cleanup, and on-download fixes run when
        /// saving as ArchiveXml.
        /// </summary>
        private List<IFixPlugin> FixPlugins { get; set; } = new List<IFixPlugin>();

        /// <summary>
        /// Gives each instance its own hash code, which fits the reference equality used by Equals
        /// and ==.
        /// </summary>
        private readonly Guid UniqueIdentifier = Guid.NewGuid();

        #endregion

        #region Properties

        /// <summary>
        /// Normalized "major.minor" form of the control sequence's standards version; for example,
        /// "10.05" is stored as "10.5". It is compared with a context CAF to decide reuse and
        /// serves as a restriction when choosing release packages.
        /// </summary>
        public String StandardsVersion { get; private set; }

        /// <summary>
        /// Class definitions parsed from the class cache feature, or the context CAF's own instance
        /// when reused. They must exist before fixes, device models and the object state are built.
        /// </summary>
        public Classes.Classes ClassData { get; private set; }

        /// <summary>
        /// Shared object state that holds the class data, the translations and both callbacks of
        /// this class. The Locale setter swaps its translation source, and UndoRedo reads from it.
        /// </summary>
        internal State ObjectsState { get; set; }

        /// <summary>
        /// Set at the very end of LoadCaf, so Device, ControlSequences and anything else reading
        /// Objects can only be used once loading has finished.
        /// </summary>
        public Objects Objects { get; private set; }

        /// <summary>
        /// Cached translation source for the current locale; LoadCaf and the Locale setter replace
        /// it.
        /// </summary>
        public ITranslationSource Translations { get; private set; }
        /// <summary>
        /// Evaluated again on every enumeration. Set 2540 is read into a map between ids and names.
        /// Its reverse lookup turns each locale name the plugin reports into an id, and names
        /// without an id are skipped. The id becomes the LocaleSet value and also selects the
        /// display text from the InternationalizationLanguages set.
        /// </summary>
        public IEnumerable<LocaleInfo> SupportedLocales {
            get {
                var setId = 2540;

                var readAbleNames = new BidirectionalDictionary<int, string>();
                foreach (var nameKvp in Translations.GetSet(setId)) {
                    readAbleNames.Add(nameKvp.Key, nameKvp.Value);
                }

                var translationSet = Translations.GetSet((int)EnumSet.InternationalizationLanguages);

                foreach (var locale in TranslationPlugin.GetSupportedLocales((IFileSource)new FileSources(TranslationFeature.Contents))) {
                    if (!readAbleNames.Reverse.TryGetValue(locale, out int value)) {
                        continue;
                    }
                    yield return new LocaleInfo((LocaleSet)value, translationSet.Get(value));
                }
            }
        }
        /// <summary>
        /// Created once per load from the translations feature's plugin assembly. The Locale setter
        /// and GetTranslation reuse it to build new translation sources.
        /// </summary>
        private ITranslationPlugin TranslationPlugin { get; set; }
        /// <summary>
        /// Translations feature whose file contents are handed to the plugin each time a
        /// translation source is built.
        /// </summary>
        private Feature TranslationFeature { get; set; }
        ///<exception cref="System.Exception"> Unable to retrieve the locale display string for the requested locale.</exception>
        ///<exception cref="System.Exception"> Unable to change the locale to {0} on the CAF.</exception>
        ///<exception cref="System.Exception"> Unable to change the locale to {0} in the object state.</exception>
        public LocaleSet Locale {
            get {
                return locale;
            }
            set {
                // Each step is wrapped so that any failure becomes the exception listed above. Two
                // separate cached sources are built, one for Translations and one for the object
                // state. The field is assigned last, after both loads have succeeded.
                String displayString = Helpers.ThrowOnFailure(() => value.GetDisplayString(), () => new Exception("Unable to retrieve the locale display string for the requested locale."));

                Translations = Helpers.ThrowOnFailure(() => new CachedTranslationSource(TranslationPlugin.GetTranslationSource(displayString, new FileSources(TranslationFeature.Contents)), 200), () => new Exception("Unable to change the locale to {0} on the CAF.".FormatInvariant(displayString)));
                ObjectsState.Translation = Helpers.ThrowOnFailure(() => new CachedTranslationSource(TranslationPlugin.GetTranslationSource(displayString, new FileSources(TranslationFeature.Contents)), 200), () => new Exception("Unable to change the locale to {0} in the object state.".FormatInvariant(displayString)));

                locale = value;
            }
        }

        /// <summary>
        /// Validation plugins from every matching validation feature, or the context CAF's manager
        /// when reused. ValidatePropertyCallback asks it for the delegates of one class and
        /// attribute.
        /// </summary>
        private ValidationsManager Validations { get; set; }

        /// <summary>
        ///     The Signals defined by this device.
        /// </summary>
        public IEnumerable<Signal> Signals => signals.Wrap();

        /// <summary>
        ///     The SystemTypes supported by this device.
        /// </summary>
        public IEnumerable<SystemType> SystemTypes => systemTypes.Wrap();

        /// <summary>
        ///     The Job Information embedded into this CAF file.
        ///     This may be empty.
        /// </summary>
        public JobInfo JobInformation { get; private set; }

        /// <summary>
        /// Built after LoadCaf in each constructor, because it needs ClassData, ObjectsState, the
        /// on-save fix plugins and Objects, all of which LoadCaf creates.
        /// </summary>
        internal ObjectsCleanup Cleanup { get; }

        #endregion

        /// <summary>
        ///     The Devices from the device packages that have a 
        ///     ModelName, DMCS Version, and ACS Version that match
        ///     the device object in this CAF.
        /// </summary>
        public RootDevice Device {
            get {
                // Picks the first installed model whose ACS version, DMCS version and model name
                // equal the device object's properties. If none matches, model is null and is
                // still passed to RootDevice. A new RootDevice is created on every read.
                var model = DeviceModels
                    .Where(m => m.ACSVersion == Objects.DeviceObject.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value
                           && m.DMCSVersion == Objects.DeviceObject.Properties[AttributeSet.DmcsVersion].AsUnsignedByte().Value
                           && m.ModelName == Objects.DeviceObject.Properties[AttributeSet.ModelName].AsString().Value)
                    .FirstOrDefault();
                return new RootDevice(this, Objects.DeviceObject, model);
            }
        }

        /// <summary>
        ///     Enumerates the device models found in the installed device packages.
        /// </summary>
        public IEnumerable<DeviceModel> DeviceModels {
            get {
                // Iterating through an iterator gives callers a sequence they cannot cast back to
                // the list and modify.
                foreach (var deviceModel in deviceModels) {
                    yield return deviceModel;
                }
            }
        }

        /// <summary>
        ///     Enumerates the generic interface models found in the installed
        ///     device interface packages.
        /// </summary>
        public IEnumerable<GenericInterfaces.GenericInterfaceModel> GenericInterfaceModels {
            get {
                foreach (var genericModel in genericInterfaceModels) {
                    yield return genericModel;
                }
            }
        }

        /// <summary>
        ///     Enumerates the Control Sequences that are children of the
        ///     device object.
        /// </summary>
        public IEnumerable<ControlSequence> ControlSequences {
            get {
                // Only direct children of the device object with the ControlSequence class are
                // returned; deeper descendants are not searched. Device is rebuilt on each access.
                foreach (var o in Device.Object.Children) {
                    if (o.ClassId == ClassSet.ControlSequence) {
                        yield return Diagram.GetDiagramInstance(o).AsControlSequence();
                    }
                }
            }
        }

        /// <summary>
        ///     Attempts to construct a CAF file from the specified stream.
        /// </summary>
        ///<exception cref="System.ArgumentNullException"> The argument {0} was null.</exception>
        ///<exception cref="System.Exception"> Unable to find the device object within the CAF.</exception>
        ///<exception cref="System.Exception"> Unable to find the control sequence object within the CAF.</exception>
        ///<exception cref="System.Exception"> Unable to find the device version within the device object.</exception> 
        ///<exception cref="System.Exception"> Unable to find the device family within the device object.</exception> 
        ///<exception cref="System.Exception"> Unable to find the standards version within the control sequence object.</exception> 
        ///<exception cref="Garvevex.Plugins.Exceptions.MissingClassCacheException"> Unable to find class cache in the available packages for device family '{0}' and device version '{1}'.</exception>
        ///<exception cref="System.Exception"> Unable to read the device version from the device version property on the device object.</exception>
        ///<exception cref="System.Exception"> Unable to read the device family from the device family property on the device object.</exception>
        ///<exception cref="System.Exception"> Unable to read the standards version from the standards version property on the control sequence object.</exception>
        ///<exception cref="System.Exception"> Unable to determine the standards version from the value of the standards version property on the control sequence.</exception>
        ///<exception cref="System.Exception"> Unable to read the class cache file from the package.</exception> 
        ///<exception cref="System.Exception"> Unable to parse the class cache source file.</exception>
        public Caf(Stream stream, PackageManager packageManager) {
            // Both arguments are checked before LoadCaf, which needs the package manager for every
            // feature lookup.
            stream.ThrowOnNull(() => new ArgumentNullException(nameof(stream)));
            packageManager.ThrowOnNull(() => new ArgumentNullException(nameof(packageManager)));

            LoadCaf(stream, packageManager);

            // Cleanup depends on ClassData, ObjectsState, FixPlugins and Objects, which all exist
            // only after LoadCaf.
            Cleanup = new ObjectsCleanup(ClassData, ObjectsState,FixPlugins.OfType<IOnSaveFixPlugin>(), Objects);
        }



        /// <summary>
        ///     Attempts to construct a CAF file from the specified stream.
        ///     Utilizes class definitions contained in the context argument.
        /// </summary>
        ///<exception cref="System.ArgumentNullException"> The argument {0} was null.</exception>
        ///<exception cref="System.Exception"> Unable to find the device object within the CAF.</exception>
        ///<exception cref="System.Exception"> Unable to find the control sequence object within the CAF.</exception>
        ///<exception cref="System.Exception"> Unable to find the device version within the device object.</exception> 
        ///<exception cref="System.Exception"> Unable to find the device family within the device object.</exception> 
        ///<exception cref="System.Exception"> Unable to find the standards version within the control sequence object.</exception> 
        ///<exception cref="Garvevex.Plugins.Exceptions.MissingClassCacheException"> Unable to find class cache in the available packages for device family '{0}' and device version '{1}'.</exception>
        ///<exception cref="System.Exception"> Unable to read the device version from the device version property on the device object.</exception>
        ///<exception cref="System.Exception"> Unable to read the device family from the device family property on the device object.</exception>
        ///<exception cref="System.Exception"> Unable to read the standards version from the standards version property on the control sequence object.</exception>
        ///<exception cref="System.Exception"> Unable to determine the standards version from the value of the standards version property on the control sequence.</exception>
        ///<exception cref="System.Exception"> Unable to read the class cache file from the package.</exception> 
        ///<exception cref="System.Exception"> Unable to parse the class cache source file.</exception>
        public Caf(Stream stream, Caf context, PackageManager packageManager) {
            stream.ThrowOnNull(() => new ArgumentNullException(nameof(stream)));
            // When the context has the same family, version and standards version, LoadCaf takes
            // class data, validations, models, signals and system types from it. Fix plugins and
            // translations are still loaded anew.
            LoadCaf(stream, packageManager, context);
            Cleanup = new ObjectsCleanup(ClassData, ObjectsState, FixPlugins.OfType<IOnSaveFixPlugin>(), Objects);
        }

        /// <summary>
        ///     Constructs the default CAF for the specified device family,
        ///     device version and standards version from the installed packages.
        /// </summary>
        ///<exception cref="System.ArgumentNullException"> The argument {0} was null.</exception>
        ///<exception cref="Garvevex.Plugins.Exceptions.MissingClassCacheException"> Unable to find class cache in the available packages for device family '{0}' and device version '{1}'.</exception>
        ///<exception cref="System.Exception"> Unable to open the default CAF.</exception>
        public Caf(int deviceFamily, int deviceVersion, String standardsVersion, PackageManager packageManager) {
            standardsVersion.ThrowOnNull(() => new ArgumentNullException(nameof(standardsVersion)));
            packageManager.ThrowOnNull(() => new ArgumentNullException(nameof(packageManager)));

            // These restrictions select a Release package in the control domain with exactly this
            // device version, device family and standards version.
            UniqueIdentifier defaultApplicationRestrictions = new UniqueIdentifier();
            defaultApplicationRestrictions.Add(PackageConstants.Packages.PackageDomainKey, PackageConstants.Packages.PackageControlDomainValue, uniqueIdentifier: true);
            defaultApplicationRestrictions.Add(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.Release.Name, uniqueIdentifier: true);
            defaultApplicationRestrictions.Add(PackageConstants.Packages.Common.DeviceVersionKey, deviceVersion.AsString(), uniqueIdentifier: true);
            defaultApplicationRestrictions.Add(PackageConstants.Packages.Common.DeviceFamilyKey, deviceFamily.AsString(), uniqueIdentifier: true);
            defaultApplicationRestrictions.Add(PackageConstants.Packages.Release.StandardVersionKey, standardsVersion, uniqueIdentifier: true);

            // The newest matching default application feature is used. If none matches, a
            // MissingClassCacheException naming the family and version is thrown.
            Feature defaultApplicationFeature = packageManager.GetLatestFeatureByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.DefaultApplication.FeatureName, defaultApplicationRestrictions);
            defaultApplicationFeature.ThrowOnNull(() => new MissingClassCacheException("Unable to find class cache in the available packages for device family '{0}' and device version '{1}'.".FormatInvariant(deviceFamily, deviceVersion)));

            // The default CAF XML inside the feature is loaded like any other CAF. The stream is
            // disposed once LoadCaf returns.
            using (Stream defaultCafStream = Helpers.ThrowOnFailure(
                () => ((ReadableFileEntry)defaultApplicationFeature.Contents[PackageConstants.Features.DefaultApplication.DefaultCafXmlPath]).OpenFile(),
                () => new Exception("Unable to open the default CAF."))) {
                LoadCaf(defaultCafStream, packageManager);
            }

            Cleanup = new ObjectsCleanup(ClassData, ObjectsState, FixPlugins.OfType<IOnSaveFixPlugin>(), Objects);

            // Each control sequence of the new CAF recomputes whether its points are fully mapped.
            // This runs after Cleanup is built, because ControlSequences reads Device and Objects.
            foreach (ControlSequence controlSequence in ControlSequences) {
                controlSequence.UpdatePointsAreFullyMapped();
            }
        }

        /// <summary>
        /// Steps run in a fixed order. Class data comes before fixes and device models, and
        /// translations come before the object state. The object state comes before signals, whose
        /// properties its factory creates. Objects comes last, because Device and the final
        /// state-text pass read it. With a matching context, class data, validations, models,
        /// signals and system types are shared instead of loaded.
        /// </summary>
        private void LoadCaf(Stream stream, PackageManager packageManager, Caf context = null) {
            var deviceObjectRegex = new Regex(DeviceObjectReferenceRegularExpression, RegexOptions.CultureInvariant);

            var root = XmlProcessor.Read(stream);

            DomNode deviceObjectNode, controlSequenceNode, jobInfoNode;

            // One search finds three nodes: the device object by its ref pattern, the control
            // sequence by classid, and the optional jobInfo. The first two are required.
            root.FindChildNodes(n => n.Attributes.HasValue("ref", deviceObjectRegex),
                                n => n.Attributes.Contains(ClassIdAttributeName, ClassSet.ControlSequence.AsString()),
                                n => n.Name == "jobInfo")
                .Assign(out deviceObjectNode, out controlSequenceNode, out jobInfoNode);

            deviceObjectNode.ThrowOnNull(() => new Exception("Unable to find the device object within the CAF."));
            controlSequenceNode.ThrowOnNull(() => new Exception("Unable to find the control sequence object within the CAF."));

            // Rewrites the device reference in the raw tree before any object is built from it.
            // Save later calls ChangeDeviceReferenceToInstance1 on the output tree.
            ObjectsCleanup.ChangeDeviceReferenceToInstance(root, deviceObjectNode);

            // A CAF without jobInfo gets an empty jobInfo node, so JobInformation is always set
            // after loading.
            jobInfoNode = jobInfoNode.OnNull(() => new DomNode(DomNamespace.None + "jobInfo"));
            JobInformation = new JobInfo(jobInfoNode);

            // In the block below, the device version comes from the AcsVersion property and the
            // device family from the DmcsVersion property.
            int deviceVersion = -1;
            int deviceFamily = -1;

            {
                deviceObjectNode.FindChildNodes(
                        n => n.Attributes.Contains(IdAttributeName, AttributeSet.AcsVersion.AsString()),
                        n => n.Attributes.Contains(IdAttributeName, AttributeSet.DmcsVersion.AsString()))
                    .Assign(out DomNode deviceVersionNode, out DomNode deviceFamilyNode);

                deviceVersionNode.ThrowOnNull(() => new Exception("Unable to find the device version within the device object."));
                deviceFamilyNode.ThrowOnNull(() => new Exception("Unable to find the device family within the device object."));

                // The number is the text at the first child of the first child of the property
                // node. Any exception while reaching or converting it is replaced by the exception
                // given here.
                deviceVersion = Helpers.ThrowOnFailure(
                    () => deviceVersionNode.Content[0].Content[0].Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnInvalid),
                    () => new Exception("Unable to read the device version from the device version property on the device object."));
                deviceFamily = Helpers.ThrowOnFailure(
                    () => deviceFamilyNode.Content[0].Content[0].Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnInvalid),
                    () => new Exception("Unable to read the device family from the device family property on the device object."));
            }

            {
                controlSequenceNode.FindChildNodes(
                        n => n.Attributes.Contains(IdAttributeName, AttributeSet.StandardsVersion.AsString()),
                        n => n.Attributes.Contains(IdAttributeName, AttributeSet.Locale.AsString()))
                    .Assign(out DomNode standardsVersionNode, out DomNode localeNode);

                standardsVersionNode.ThrowOnNull(() => new Exception("Unable to find the standards version within the control sequence object."));
                string standardsVersionString = Helpers.ThrowOnFailure(
                    () => standardsVersionNode.Content[0].Content[0].Content.Text,
                    () => new Exception("Unable to read the standards version from the standards version property on the control sequence object."));

                // Without a locale property the locale is English. A parsed number is narrowed to
                // ushort before the cast to LocaleSet.
                locale = (LocaleSet)(ushort)(localeNode?.Content[0].Content[0].Content.Text.ToInt32(ParseFailureHandlingOptions.ReturnInvalid) ?? (int)LocaleSet.English);

                // Drops leading zeros from both parts and keeps at least one digit in the minor
                // part. For example, "10.05" gives "10.5", "010.4" gives "10.4" and "10.0" stays
                // "10.0". Any exception inside is replaced by the standards version exception.
                string standardsVersion = Helpers.ThrowOnFailure(() => {
                    string major;
                    string minor;
                    standardsVersionString.Split('.').Assign(out major, out minor);
                    return major.TrimStart('0') + "." + minor.TrimStart('0').PadLeft(1, '0');
                }, () => new Exception("Unable to determine the standards version from the value of the standards version property on the control sequence."));
                StandardsVersion = standardsVersion;
            }

            //Re-use ClassData if it was defined already
            // if everthing matches
            //    -family
            //    -version
            //    -standards
            bool reuseClassData = context != null
                && context.Device.Family == deviceFamily
                && context.Device.Version == deviceVersion
                && context.StandardsVersion == StandardsVersion;

            // Common restrictions pick the DeviceCommon package for this family and version, which
            // supplies the class cache and translations. The release restrictions below also
            // include the standards version and pick the Release package for signals and system
            // types.
            UniqueIdentifier commonRestrictions = new UniqueIdentifier();
            commonRestrictions.Add(PackageConstants.Packages.PackageDomainKey, PackageConstants.Packages.PackageControlDomainValue, uniqueIdentifier: true);
            commonRestrictions.Add(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.DeviceCommon.Name, uniqueIdentifier: true);
            commonRestrictions.Add(PackageConstants.Packages.Common.DeviceVersionKey, deviceVersion.AsString(), uniqueIdentifier: true);
            commonRestrictions.Add(PackageConstants.Packages.Common.DeviceFamilyKey, deviceFamily.AsString(), uniqueIdentifier: true);

            UniqueIdentifier releaseRestrictions = new UniqueIdentifier();
            releaseRestrictions.Add(PackageConstants.Packages.PackageDomainKey, PackageConstants.Packages.PackageControlDomainValue, uniqueIdentifier: true);
            releaseRestrictions.Add(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.Release.Name, uniqueIdentifier: true);
            releaseRestrictions.Add(PackageConstants.Packages.Common.DeviceVersionKey, deviceVersion.AsString(), uniqueIdentifier: true);
            releaseRestrictions.Add(PackageConstants.Packages.Common.DeviceFamilyKey, deviceFamily.AsString(), uniqueIdentifier: true);
            releaseRestrictions.Add(PackageConstants.Packages.Release.StandardVersionKey, StandardsVersion, uniqueIdentifier: true);

            // Reuse shares the context's Classes instance. Otherwise the newest class cache
            // feature is required, and its XML is parsed; the stream is disposed once parsing
            // ends.
            if (reuseClassData) {
                ClassData = context.ClassData;
            }
            else {
                Feature classCacheFeature = packageManager.GetLatestFeatureByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.ClassCache.FeatureName, commonRestrictions);
                classCacheFeature.ThrowOnNull(() => new MissingClassCacheException("Unable to find class cache in the available packages for device family '{0}' and device version '{1}'.".FormatInvariant(deviceFamily, deviceVersion)));

                Stream classCacheStream = Helpers.ThrowOnFailure(
                    () => ((ReadableFileEntry)classCacheFeature.Contents[PackageConstants.Features.ClassCache.ClassCacheXmlPath]).OpenFile(),
                    inner => new Exception("Unable to read the class cache file from the package.", inner));

                using (classCacheStream) {
                    ClassData = Helpers.ThrowOnFailure(
                        () => new Classes.Classes(classCacheStream),
                        inner => new Exception("Unable to parse the class cache source file.", inner));
                }
            }

            // The on-open fixes work on the raw XML tree before Objects is built, so the object
            // model already sees their changes.
            FixPlugins.AddRange(LoadFixes());

            foreach (var plugin in FixPlugins.OfType<IOnOpenFixPlugin>()) {
                plugin.Fix(root, ClassData);
            }

            //the caf is only upgraded ala Caf.Upgrade if the
            //caller says please          

            {
                // Unlike class data, the translations feature and plugin are loaded again even
                // when a context is reused.
                TranslationFeature = packageManager.GetLatestFeatureByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.Translations.FeatureName, commonRestrictions);
                TranslationPlugin = LoadTranslationsPlugin(TranslationFeature);
            }

            // Uses the locale read from the control sequence. It must run before State is built,
            // because the state takes this source.
            Translations = new CachedTranslationSource(TranslationPlugin.GetTranslationSource(locale.GetDisplayString(), new FileSources(TranslationFeature.Contents)), 200);

            if (reuseClassData) {
                // The context's validation manager and lists are assigned by reference, so both
                // CAFs share the same instances. The Signal objects in the shared list were
                // created with the context CAF and its object state. A new State is still built
                // for this CAF.
                Validations = context.Validations;

                ObjectsState = new State(ClassData, Translations, ValidatePropertyCallback, DetermineEnumSetCallback);

                deviceModels = context.deviceModels;
                genericInterfaceModels = context.genericInterfaceModels;

                signals = context.signals;
                systemTypes = context.systemTypes;
            }
            else {
                {
                    // No package type is set, so every latest unique validation feature for this
                    // family and version in the control domain is loaded.
                    var valRestrictions = new UniqueIdentifier();

                    valRestrictions.Add(PackageConstants.Packages.PackageDomainKey, PackageConstants.Packages.PackageControlDomainValue, uniqueIdentifier: true);
                    valRestrictions.Add(PackageConstants.Packages.Common.DeviceVersionKey, deviceVersion.AsString(), uniqueIdentifier: true);
                    valRestrictions.Add(PackageConstants.Packages.Common.DeviceFamilyKey, deviceFamily.AsString(), uniqueIdentifier: true);

                    IEnumerable<Feature> validationFeatures = packageManager.GetLatestUniqueFeaturesByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.Validations.FeatureName, valRestrictions);
                    Validations = LoadValidations(validationFeatures, ClassData);
                }

                // The state must exist before LoadSignals, which creates signal properties through
                // ObjectsState.ObjectFactory.
                ObjectsState = new State(ClassData, Translations, ValidatePropertyCallback, DetermineEnumSetCallback);

                // Device models are built with ClassData, which is already set at this point.
                deviceModels = LoadDeviceModels(packageManager);
                genericInterfaceModels = LoadGenericInterfaceModels(packageManager);

                {
                    // A missing signals or system types feature gives an empty list instead of an
                    // exception.
                    Feature signalsFeature = packageManager.GetLatestFeatureByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.Signals.FeatureName, releaseRestrictions);
                    signals = LoadSignals(signalsFeature);
                }

                {
                    Feature systemTypesFeature = packageManager.GetLatestFeatureByIdentifier(PackageConstants.Packages.Common.Version, PackageConstants.Features.SystemTypes.FeatureName, releaseRestrictions);
                    systemTypes = LoadSystemTypes(systemTypesFeature);
                }
            }

            // The objects are built from the tree after the on-open fixes. Objects then ties them
            // to this CAF, the class data, the validations and the state.
            var objects = new Garvevex.Objects.Elements.Objects(root, ObjectsState);
            Objects = new Objects(this, objects, ClassData, Validations, ObjectsState);

            // Refreshes related properties for every descendant of the device whose BacNetExposed
            // is false and that has an inactive, active or state text property. It reads Device,
            // so it must follow the assignment of Objects.
            foreach (Object descendant in Device.Object.Descendants) {
                if (!descendant.BacNetExposed) {
                    if (descendant.Properties[AttributeSet.InactiveText] != null
                        || descendant.Properties[AttributeSet.ActiveText] != null
                        || descendant.Properties[AttributeSet.StateText] != null) {
                        Helpers.UpdateStatesTextRelatedProperties(descendant);
                    }
                }
            }
        }

        /// <summary>
        /// The root of SystemTypes.xml must be SystemTypes, and each child a SystemType with Id and
        /// Name attributes. A missing feature or file gives an empty list. Any unexpected node or
        /// attribute throws, so no partial list is returned.
        /// </summary>
        private List<SystemType> LoadSystemTypes(Feature systemTypesFeature) {
            List<SystemType> results = new List<SystemType>();
            if (systemTypesFeature == null) {
                return results;
            }

            ReadableFileEntry systemTypesFile = systemTypesFeature.Contents["SystemTypes.xml"] as ReadableFileEntry;
            if (systemTypesFile == null) {
                return results;
            }
            using (var stream = systemTypesFile.OpenFile()) {
                DomNode systemTypesNode = XmlProcessor.Read(stream);
                (systemTypesNode.Name == "SystemTypes").ThrowOnFalse(() => new Exception("A SystemTypes node was expected at the root of SystemTypes.xml, but found a '{0}' node instead.".FormatInvariant(systemTypesNode.Name)));

                systemTypesNode.Content.ForEach(systemTypeNode => {
                    (systemTypeNode.Name == "SystemType").ThrowOnFalse(() => new Exception("A SystemType node was expected, found a '{0}' node instead.".FormatInvariant(systemTypeNode.Name)));
                    // Both attributes are required. An Id that cannot be converted to ushort is
                    // reported with the exception below.
                    systemTypeNode.Attributes.TryGetValue("Id", out string idAttr).ThrowOnFalse(() => new Exception("Expecting an 'Id' attribute on the SystemType tag."));
                    ushort id = Helpers.ThrowOnFailure(
                        () => idAttr.ToUInt16(ParseFailureHandlingOptions.ReturnInvalid),
                        () => new Exception("Unable to determine the id for a SystemType node."));
                    systemTypeNode.Attributes.TryGetValue("Name", out string name).ThrowOnFalse(() => new Exception("Expecting a 'Name' attribute on the SystemType tag."));

                    List<SystemConfiguration> systemConfigurations = new List<SystemConfiguration>();
                    List<ToolDeviceTypeSet> deviceTypes = new List<ToolDeviceTypeSet>();

                    // Children may only be SystemConfiguration, with Id and Name, or DeviceType,
                    // whose Name must parse as a ToolDeviceTypeSet member. Any other node throws.
                    systemTypeNode.Content.ForEach(childNode => {
                        if (childNode.Name == "SystemConfiguration") {
                            ushort configurationId = Helpers.ThrowOnFailure(
                                () => childNode.Attributes["Id"].ToUInt16(ParseFailureHandlingOptions.ReturnInvalid),
                                inner => new Exception("Unable to determine the System Configuration id.", inner));
                            string configurationName = Helpers.ThrowOnFailure(
                                () => childNode.Attributes["Name"],
                                inner => new Exception("Unable to determine the System Configuration name.", inner));
                            systemConfigurations.Add(new SystemConfiguration(configurationId, configurationName));
                        }
                        else if (childNode.Name == "DeviceType") {
                            if (childNode.Attributes.TryGetValue("Name", out string typeName)) {
                                // Enum.TryParse here is case-sensitive and also accepts numeric
                                // text such as "3".
                                if (System.Enum.TryParse(typeName, out ToolDeviceTypeSet deviceTypeParsed)) {
                                    deviceTypes.Add(deviceTypeParsed);
                                }
                                else {
                                    throw new Exception("Unable to determine the Device Type name.");
                                }
                            }
                            else {
                                throw new Exception("Unable to determine the Device Type name.");
                            }
                        }
                        else {
                            throw new Exception("Expecting a 'SystemConfiguration' or 'DeviceType' node, found a {0} node instead.".FormatInvariant(childNode.Name));
                        }
                    });
                    results.Add(new SystemType(id, name, deviceTypes, systemConfigurations));
                });
            }
            return results;
        }

        /// <summary>
        /// Reads signals.xml into Signal objects. The root is signals, each child is a class node
        /// with a class id and optional port classes, and its signal nodes carry id, type and
        /// coupling. A missing feature or file gives an empty list. The file stream is closed
        /// before the tree is walked.
        /// </summary>
        private List<Signal> LoadSignals(Feature signalsFeature) {
            List<Signal> signals = new List<Signal>();
            if (signalsFeature == null) {
                return signals;
            }
            ReadableFileEntry signalsFile = signalsFeature.Contents["signals.xml"] as ReadableFileEntry;
            if (signalsFile == null) {
                return signals;
            }
            DomNode signalsNode;
            using (var stream = signalsFile.OpenFile()) {
                signalsNode = XmlProcessor.Read(stream);
            }
            (signalsNode.Name == "signals").ThrowOnFalse(() => new Exception("A signal node was expected at the root of signals.xml, but found a '{0}' node instead.".FormatInvariant(signalsNode.Name)));

            signalsNode.Content.ForEach(classNode => {
                (classNode.Name == "class").ThrowOnFalse(() => new Exception("A class node was expected, found a '{0}' node instead.".FormatInvariant(classNode.Name)));
                // The class id is read as an integer and narrowed to ushort before the ClassSet
                // cast.
                classNode.Attributes.TryGetValue(IdAttributeName, out string idAttr).ThrowOnFalse(() => new Exception("Expecting an 'id' attribute on the class tag."));
                ClassSet classId = Helpers.ThrowOnFailure(
                    () => (ClassSet)(ushort)idAttr.ToInt32(ParseFailureHandlingOptions.ReturnInvalid),
                    () => new Exception("Unable to determine the class id for a class node."));

                classNode.Content.ForEach(signalNode => {
                    (signalNode.Name == "signal").ThrowOnFalse(() => new Exception("Expecting a 'signal' node, found a {0} node instead.".FormatInvariant(signalNode.Name)));

                    // Any failure reading id, type or coupling is wrapped with the inner
                    // exception, so the cause is kept.
                    SignalSet id = Helpers.ThrowOnFailure(
                        () => (SignalSet)(ushort)signalNode.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ReturnInvalid),
                        inner => new Exception("Unable to determine the signal id.", inner));
                    SignalTypeSet type = Helpers.ThrowOnFailure(
                        () => (SignalTypeSet)(ushort)signalNode.Attributes["type"].ToInt32(ParseFailureHandlingOptions.ReturnInvalid),
                        inner => new Exception("Unable to determine the signal type.", inner));
                    bool coupling = Helpers.ThrowOnFailure(
                        () => signalNode.Attributes["coupling"].ToBoolean(false),
                        inner => new Exception("Unable to determine the signal coupling.", inner));
                    // The port classes come from the enclosing class node, not the signal, so all
                    // signals of one class share them. An absent attribute gives null.
                    ClassSet? sensorPort = Helpers.ThrowOnFailure(delegate {
                        return classNode.Attributes.TryGetValue("sensorPortClass", out string clazz) ? new ClassSet?((ClassSet)(ushort)clazz.ToInt32(ParseFailureHandlingOptions.ReturnInvalid)) : null;
                    }, inner => new Exception("Unable to read the sensor port class.", inner));
                    ClassSet? controlPointPort = Helpers.ThrowOnFailure(delegate {
                        return classNode.Attributes.TryGetValue("controlPointPortClass", out string clazz) ? new ClassSet?((ClassSet)(ushort)clazz.ToInt32(ParseFailureHandlingOptions.ReturnInvalid)) : null;
                    }, inner => new Exception("Unable to read the control point port class.", inner));
                    List<Garvevex.Objects.Elements.Property> properties = new List<Garvevex.Objects.Elements.Property>();
                    // Each child of a signal node becomes a property created by the object factory
                    // with no parent. Children for which the factory returns null are skipped.
                    signalNode.Content.ForEach(propertyNode => {
                        Garvevex.Objects.Elements.Property ph = ObjectsState.ObjectFactory.Create<Garvevex.Objects.Elements.Property>(null, propertyNode, ObjectsState);
                        if (ph != null) {
                            properties.Add(ph);
                        }
                    });

                    // Each signal keeps a reference to this CAF.
                    signals.Add(new Signal(this, classId, controlPointPort, sensorPort, id, type, coupling, properties));
                });
                
            });

            return signals;
        }

        /// <summary>
        /// The object state calls this for a property handler chain. The chain is tested against
        /// the patterns below in order, and the first match decides which resolver computes an enum
        /// set id for a handler. No match returns null. Each resolver turns any exception into
        /// null.
        /// </summary>
        private Func<PropertyHandler, int?> DetermineEnumSetCallback(PropertyHandlerChain chain) {

            // Looks through the children of the owning CAF object for the first StateArray-derived
            // object whose EocObjectId member is 32520. It returns that object's ObjectId member.
            Func<PropertyHandler, int?> tryGetStateTextReferenceEnumSet = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    foreach (var o in ph.GetParentCafObject(Objects).Children) {
                        if (o.Class.InheritsFrom(ClassSet.StateArray)) {
                            var eps = o.Properties[AttributeSet.EocObjectId].AsEnum().Value;
                            if (eps.Member == 32520) {
                                eps = o.Properties[AttributeSet.ObjectId].AsEnum().Value;
                                return (int)eps.Member;
                            }
                        }
                    }
                    return (int?)null;
                }, () => (int?)null);
            };

            // Same search with member 85. The null-conditional reads skip children without an
            // EocObjectId value instead of ending the whole search in the catch.
            Func<PropertyHandler, int?> getBinaryInputOutputValueStateText = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    foreach (var o in ph.GetParentCafObject(Objects).Children) {
                        if (o.Class.InheritsFrom(ClassSet.StateArray)) {
                            int? member = o.Properties[AttributeSet.EocObjectId]?.AsEnum()?.Value.Member;
                            if (member == 85) {
                                return (int?)o.Properties[AttributeSet.ObjectId].AsEnum().Value.Member;
                            }
                        }
                    }
                    return (int?)null;
                }, () => (int?)null);
            };

            // Reads the one-based OperatorA index from the struct two levels up. An index outside
            // 1 to 100 or above the number of input entries gives null. For index 3, the label
            // comes from inputs[2], and the first StateArray child whose EocObjectId equals that
            // label supplies its ObjectId member.
            Func<PropertyHandler, int?> getOperatorBValueStateText = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    byte index = ph.ParentHandler.ParentHandler.AsStruct()[ComplexAttributes.FiniteStateMachine.TransitionExpressionArray.OperatorA].AsUnsignedByte().Value;

                    if (index < 1 || index > 100) {
                        return (int?)null;
                    }

                    ArrayPropertyHandler inputs = ph.GetParentObject().Properties[AttributeSet.InputInformationArray].AsArray();

                    if (index > inputs.Count()) {
                        return (int?)null;
                    }

                    var inputLabel = inputs[index - 1].AsStruct()[ComplexAttributes.FiniteStateMachine.InputInformationArray.InputLabel].AsEnum().Value;

                    foreach (var o in ph.GetParentCafObject(Objects).Children) {
                        if (o.Class.InheritsFrom(ClassSet.StateArray) && o.Properties[AttributeSet.EocObjectId].AsEnum().Value == inputLabel) {
                            return (int?)o.Properties[AttributeSet.ObjectId].AsEnum().Value.Member;
                        }
                    }
                    return (int?)null;

                }, () => (int?)null);
            };

            // Returns the ObjectId member of the CAF object that owns the property.
            Func<PropertyHandler, int?> getClockEvent = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    return (int?)ph.GetParentCafObject(Objects).Properties[AttributeSet.ObjectId].AsEnum().Value.Member;
                }, () => (int?)null);
            };

            // Reads the first item of the struct two levels up as an attribute reference and looks
            // up the referenced object. It returns the enum set of that attribute on the object,
            // or null when the object is missing or the attribute has no enum set.
            Func<PropertyHandler, int?> getAttributeReferenceSource = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    AttributeReferencePropertyHandler attributeReference = ph.ParentHandler.ParentHandler.AsStruct().Items[0].AsAttributeReference();
                    Object source = Objects[attributeReference.Value.Reference];
                    AttributeSet attribute = attributeReference.Value.Attribute;
                    if (source == null) {
                        return (int?)null;
                    }
                    if (!Helpers.TryGetEnumSetForProperty(source, attribute, out EnumSet? enumSet)) {
                        return (int?)null;
                    }
                    return (int)enumSet.Value;
                }, () => (int?)null);
            };

            // Like the resolver above, but the struct holds an object reference in item 0 and a
            // property id enumeration in item 1. The member of item 1 is cast to AttributeSet.
            Func<PropertyHandler, int?> getReferenceSource = ph => {
                return ExceptionHelpers.OnFailure(() => {
                    StructPropertyHandler structProperty = ph.ParentHandler.ParentHandler.AsStruct();
                    BACoidPropertyHandler objRef = structProperty.Items[0].AsBACoid();
                    EnumerationPropertyHandler propId = structProperty.Items[1].AsEnum();
                    if (!Helpers.TryGetEnumSetForProperty(Objects[objRef.Value], (AttributeSet)propId.Value.Member, out EnumSet? enumSet)) {
                        return (int?)null;
                    }
                    return (int)enumSet.Value;
                }, () => (int?)null);
            };

            // Each test names the handler's own id and type, then the types of its parents going
            // outward, with ids where given.
            if (chain.Is(ComplexAttributes.ActivitySequencer.StateBlockList.State, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3162, PropertyHandlerTypes.List).IsTrue()) {
                return tryGetStateTextReferenceEnumSet;
            }
            if (chain.Is(ComplexAttributes.ActivitySequencer.StateConnectionList.State, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3461, PropertyHandlerTypes.List).IsTrue()) {
                return tryGetStateTextReferenceEnumSet;
            }


            // Input labels in this array always resolve to the Attribute enum set, whatever the
            // handler.
            if (chain.Is(ComplexAttributes.FiniteStateMachine.InputInformationArray.InputLabel, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3304, PropertyHandlerTypes.Array).IsTrue()) {
                return ph => (int)EnumSet.Attribute;
            }

            if (chain.Is(ComplexAttributes.FiniteStateMachine.SimpleStateArray.StateName, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3186, PropertyHandlerTypes.Array).IsTrue()) {
                return getBinaryInputOutputValueStateText;
            }
            if (chain.Is(ComplexAttributes.FiniteStateMachine.SimpleStateArray.StateEnum, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3186, PropertyHandlerTypes.Array).IsTrue()) {
                return getBinaryInputOutputValueStateText;
            }

            // Operands in this array always resolve to the FsmOperators enum set.
            if (chain.Is(ComplexAttributes.FiniteStateMachine.TransitionExpressionArray.Operand, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3189, PropertyHandlerTypes.Array).IsTrue()) {
                return ph => (int)EnumSet.FsmOperators;
            }
            if (chain.Is(ComplexAttributes.FiniteStateMachine.TransitionExpressionArray.OperatorBValue, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Choice).ParentIs(PropertyHandlerTypes.Struct).ParentIs(3189, PropertyHandlerTypes.Array).IsTrue()) {
                return getOperatorBValueStateText;
            }

            // Only the handler itself is tested here; its parents are not.
            if (chain.Is(3404, PropertyHandlerTypes.Enum).IsTrue()) {
                return getBinaryInputOutputValueStateText;
            }

            if (chain.Is(ComplexAttributes.JalberioSchedule.WeeklySchedule.Value, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Choice).ParentIs(PropertyHandlerTypes.Struct).ParentIs(PropertyHandlerTypes.List).ParentIs(123, PropertyHandlerTypes.Array).IsTrue()) {
                return getClockEvent;
            }


            if (chain.Is(ComplexAttributes.JalberioSchedule.ExceptionSchedule.TimeValuesMembers.Value, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Choice).ParentIs(PropertyHandlerTypes.Struct).ParentIs(ComplexAttributes.JalberioSchedule.ExceptionSchedule.TimeValues, PropertyHandlerTypes.List).ParentIs(PropertyHandlerTypes.Struct).ParentIs(38, PropertyHandlerTypes.List).IsTrue()) {
                return getClockEvent;
            }

            if (chain.Is(174, PropertyHandlerTypes.Enum).IsTrue()) {
                return getClockEvent;
            }

            if (chain.Is(ComplexAttributes.SimpleInterlock.Source.Value, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Choice).ParentIs(PropertyHandlerTypes.Struct).ParentIs(751, PropertyHandlerTypes.List).IsTrue()) {
                return getAttributeReferenceSource;
            }

            if (chain.Is(ComplexAttributes.ControlSequence.BreakConditions.Value, PropertyHandlerTypes.Enum).ParentIs(PropertyHandlerTypes.Choice).ParentIs(PropertyHandlerTypes.Struct).ParentIs(64019, PropertyHandlerTypes.List).IsTrue()) {
                return getReferenceSource;
            }
            // Any enum directly under a choice with this id matches. Being last, it applies only
            // when no earlier test matched.
            if (chain.Is(PropertyHandlerTypes.Enum).ParentIs(3809, PropertyHandlerTypes.Choice).IsTrue()) {
                return getBinaryInputOutputValueStateText;
            }

            return null;
        }

        /// <summary>
        ///     Validates all of the devices, object, properties, and
        ///     property values inside the CAF.
        /// </summary>
        public List<Failure> Validate() {
            // Requires Objects, so it works only after loading. An empty list means no failures;
            // the Save overloads treat any entry as a reason not to write.
            return Objects.Validate();
        }

        /// <summary>
        /// Objects whose class has no id give no failures. Otherwise the owning CAF object is found
        /// through its ObjectReference. The failures from every delegate GetValidations returns for
        /// the class and attribute are concatenated in that order.
        /// </summary>
        private List<Failure> ValidatePropertyCallback(PropertyHandler propertyHandler, AttributeSet attribute) {
            ClassSet? classId;
            Garvevex.Objects.Object obj = propertyHandler.GetParentObject();
            if ((classId = obj.Class.Id) == null) {
                return new List<Failure>(0);
            }
            BACoid BACoid = obj.Properties[AttributeSet.ObjectReference].AsBACoid().Value;
            Object cafObject = Objects[BACoid];
            IEnumerable<ValidatePropertyDelegate> validations = Validations.GetValidations(classId.Value, attribute);
            List<Failure> failures = new List<Failure>();
            foreach (ValidatePropertyDelegate del in validations) {
                failures.AddRange(del(cafObject, propertyHandler));
            }
            return failures;
        }

        private IEnumerable<IFixPlugin> LoadFixes() {
            // Instances are created only when the sequence is enumerated, which the AddRange in
            // LoadCaf does once per load. Each type needs a public parameterless constructor, and
            // a type that is not an IFixPlugin yields a null entry.
            foreach (Type type in ReflectionCache.FixTypesCache) {
                var con = type.GetConstructor(Type.EmptyTypes);
                con.ThrowOnNull(() => new Exception("No default constructor for the {0}.".FormatInvariant(nameof(IFixPlugin))));
                yield return con.Invoke(null) as IFixPlugin;
            }
        }

        /// <summary>
        /// Reads the DLL name from the feature's plugin file and loads that assembly through
        /// AssemblyCache. It then creates the first exported type assignable to ITranslationPlugin
        /// with its public parameterless constructor. A missing type or constructor throws.
        /// </summary>
        private static ITranslationPlugin LoadTranslationsPlugin(Feature feature) {
            var dllName = ReadDllNameFromPluginFile(feature);

            var translationPliuginType = AssemblyCache.GetAssemblyFromFeature(feature, dllName).GetExportedTypes()
                .Where(t => typeof(ITranslationPlugin).IsAssignableFrom(t)).FirstOrDefault();
            translationPliuginType.ThrowOnNull(() => new Exception("No implementation of {0} found within the plugin assembly.".FormatInvariant(nameof(ITranslationPlugin))));

            var translationPluginConstructor = translationPliuginType.GetConstructor(Type.EmptyTypes);
            translationPluginConstructor.ThrowOnNull(() => new Exception("No default constructor for the {0}.".FormatInvariant(nameof(ITranslationPlugin))));

            return translationPluginConstructor.Invoke(null) as ITranslationPlugin;
        }

        /// <summary>
        /// Builds models from DeviceInfo features of Device packages. FEC, IOM and SmartEquipment
        /// types are grouped by device version, family and model. The other five types are grouped
        /// by device type and model only. Sorting newest first before grouping makes each group's
        /// first feature the newest, because grouping keeps source order. Models that can be
        /// neither root nor child are dropped.
        /// </summary>
        private List<DeviceModel> LoadDeviceModels(PackageManager packageManager) {
            IEnumerable<DeviceModel> installedDevices =
                packageManager.Features[PackageConstants.Packages.Common.Version]
                .Where(f => f.Name == PackageConstants.Features.DeviceInfo.FeatureName
                       && (bool)f.PackageIdentifier.Has(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.Device.Name)
                       && ((bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.FEC)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.IOM)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.SmartEquipment)))
                .OrderByDescending(f => f.Timestamp)
                .GroupBy(f => new {
                    DeviceVersion = f.PackageIdentifier[PackageConstants.Packages.Common.DeviceVersionKey, unique: true],
                    DeviceFamily  = f.PackageIdentifier[PackageConstants.Packages.Common.DeviceFamilyKey, unique: true],
                    Model         = f.PackageIdentifier[PackageConstants.Packages.Device.Model,            unique: true]
                })
                .Select(deviceGroups => deviceGroups.FirstOrDefault())
                .Select(feature => new DeviceModel(ClassData, feature))
                .Where(device => (device.CanBeChildDevice || device.CanBeRootDevice));

            IEnumerable<DeviceModel> genericIOs =
                packageManager.Features[PackageConstants.Packages.Common.Version]
                .Where(f => f.Name == PackageConstants.Features.DeviceInfo.FeatureName
                       && (bool)f.PackageIdentifier.Has(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.Device.Name)
                       && ((bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.LocalDisplay)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.NetSensorActuator)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.RomutecIOM)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.ZigBeeFieldRouter)
                           || (bool)f.PackageIdentifier.Has(PackageConstants.Packages.Device.DeviceType, PackageConstants.Packages.Device.DeviceTypes.SABusDeviceIntegration)))
                .OrderByDescending(f => f.Timestamp)
                .GroupBy(f => new {
                    DeviceType = f.PackageIdentifier[PackageConstants.Packages.Device.DeviceType, unique: true],
                    Model      = f.PackageIdentifier[PackageConstants.Packages.Device.Model,      unique: true]
                })
                .Select(deviceGroups => deviceGroups.FirstOrDefault())
                .Select(feature => new DeviceModel(ClassData, feature))
                .Where(device => (device.CanBeChildDevice || device.CanBeRootDevice));

            // Root and child device models come first in the list, then the generic ones. The list
            // is materialized, so later lookups do not run the package query again.
            return installedDevices.Concat(genericIOs).ToList();
        }

        /// <summary>
        /// Uses the same newest-per-group selection for GenericInterfaceInfo features of
        /// DeviceInterface packages, keyed by interface name, revision and vendor id. Unlike device
        /// models, nothing is filtered after grouping.
        /// </summary>
        public List<GenericInterfaces.GenericInterfaceModel> LoadGenericInterfaceModels(PackageManager packageManager) {
            return
                packageManager.Features[PackageConstants.Packages.Common.Version]
                .Where(f => f.Name == PackageConstants.Features.GenericInterfaceInfo.FeatureName
                       && (bool)f.PackageIdentifier.Has(PackageConstants.Packages.PackageTypeKey, PackageConstants.Packages.DeviceInterface.Name))
                .OrderByDescending(f => f.Timestamp)
                .GroupBy(f => new {
                    InterfaceName     = f.PackageIdentifier[PackageConstants.Packages.DeviceInterface.InterfaceName,     unique: true],
                    InterfaceRevision = f.PackageIdentifier[PackageConstants.Packages.DeviceInterface.InterfaceRevision, unique: true],
                    VendorId          = f.PackageIdentifier[PackageConstants.Packages.DeviceInterface.VendorId,          unique: true]
                })
                .Select(deviceGroups => deviceGroups.FirstOrDefault())
                .Select(feature => new GenericInterfaces.GenericInterfaceModel(feature))
                .ToList();
        }

        /// <summary>
        ///     Saves the CAF to the provided stream.
        /// </summary>
        /// <remarks>
        ///     This method should be called after you create or change the CAF since
        ///     the stream provided for the construction of the CAF won't actually be updated
        ///     when you call the save function.
        ///     This function will validate the CAF prior to saving it if the validate
        ///     parameter has been provided and its value is true.
        /// </remarks>
        public List<Failure> Save(Stream stream, bool validate = true) {
            // Saves as plain XML, without the download fixes.
            return Save(stream, validate, false);
        }

        /// <summary>
        ///     Saves the CAF to the provided stream.
        /// </summary>
        /// <remarks>
        ///     This method should be called after you create or change the CAF since
        ///     the stream provided for the construction of the CAF won't actually be updated
        ///     when you call the save function.
        ///     This function will validate the CAF prior to saving it if the validate
        ///     parameter has been provided and its value is true.
        /// </remarks>
        public List<Failure> Save(Stream stream, OutputFormat outputFormat, bool validate = true) {
            // Validation runs once here, and the inner calls pass false so it is not repeated. If
            // anything fails, nothing is written to the stream.
            if (validate) {
                List<Failure> failures = Validate();
                if (failures.Count > 0) {
                    return failures;
                }
            }

            switch (outputFormat) {
            case OutputFormat.Xml:
                return Save(stream, false);
            case OutputFormat.Caf: {

                    // The archive is opened with leaveOpen, so the caller's stream stays open
                    // after the archive is disposed. The document is written as the single entry
                    // "caf.xml".
                    using (var archive = new ZipArchive(stream, ZipArchiveMode.Create, true)) {
                        using (var entry = archive.CreateEntry("caf.xml").Open()) {
                            return Save(entry, false);
                        }
                    }
                }
            // ArchiveXml is plain XML with the on-download fixes applied.
            case OutputFormat.ArchiveXml:
                return Save(stream, false, true);
            default:
                throw new System.InvalidOperationException("Unknown output format.");
            }
        }

        /// <summary>
        /// Builds the output tree from the live objects and tidies it in a fixed order. It prunes
        /// each object and converts them to a node. Then it prunes and reorders objects and
        /// properties, appends job information, applies object fixes and rewrites the device
        /// reference. Pruning also changes the in-memory objects.
        /// </summary>
        private List<Failure> Save(Stream stream, bool validate, bool forDownload) {
            DomNode node;
            if (validate) {
                List<Failure> failures = Validate();
                if (failures.Count > 0) {
                    return failures;
                }
            }

            foreach (Object o in Objects) {
                o.Prune();
            }
            node = ((Garvevex.Objects.Elements.ObjectElement)Objects.GetElement(false)).ToNode();

            Cleanup.PruneObjects(node);
            Cleanup.OptimizeObjectOrder(node);
            Cleanup.OrderPropertiesOfObjects(node);

            // Job information is appended only after the pruning and ordering steps have run.
            node.Content.Add(JobInformation.ToNode());

            Cleanup.FixObjects(node);
            Cleanup.ChangeDeviceReferenceToInstance1(node);

            // Download fixes run on the output tree after all cleanup steps.
            if (forDownload) {
                foreach (var fix in FixPlugins.OfType<IOnDownloadFixPlugin>()) {
                    fix.Fix(node, ClassData);
                }
            }

            // Writes the tree using the reversed namespace prefix map. The empty list returned
            // afterwards signals success.
            XmlProcessor.Write(node, stream, Useful.Xml.DomConstants.NamespacePrefixes.Reverse, true);

            return new List<Failure>();
        }

        /// <summary>
        ///     Saves the CAF to the file specified in the file path
        ///     provided.
        /// </summary>
        /// <remarks>
        ///     This method should be called after you create or change the CAF since
        ///     the stream provided for the construction of the CAF won't actually be updated
        ///     when you call the save function.
        ///     This function will validate the CAF prior to saving it if the validate
        ///     parameter has been provided and its value is true.
        /// </remarks>
        public List<Failure> Save(string path, OutputFormat outputFormat, bool validate = true) {
            // Validation runs before the file is opened, so a CAF with failures leaves any
            // existing file untouched. Each format below opens the file with FileMode.Create,
            // which replaces an existing file.
            if (validate) {
                List<Failure> failures = Validate();
                if (failures.Count > 0) {
                    return failures;
                }
            }

            switch (outputFormat) {
            case OutputFormat.Xml: {
                    using (var stream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None)) {
                        return Save(stream, false);
                    }
                }
            // For "site.caf" the zip holds one entry named "site.caf.xml". The archive owns the
            // file stream here. The entry is disposed before the archive, so its data is complete
            // when the archive finishes.
            case OutputFormat.Caf: {
                    using (var stream = new FileStream(path, FileMode.Create, FileAccess.ReadWrite, FileShare.None)) {
                        using (var archive = new ZipArchive(stream, ZipArchiveMode.Create)) {
                            using (var entry = archive.CreateEntry(Path.GetFileNameWithoutExtension(path) + ".caf.xml").Open()) {
                                return Save(entry, false);
                            }
                        }
                    }
                }
            case OutputFormat.ArchiveXml: {
                    using (var stream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None)) {
                        return Save(stream, false, true);
                    }
                }
            default:
                throw new System.InvalidOperationException("Unknown output format.");
            }
        }

        /// <summary>
        /// Plugin types from every feature are collected into a list first. A feature without a
        /// valid plugin therefore throws before any type reaches the manager.
        /// </summary>
        private static ValidationsManager LoadValidations(IEnumerable<Feature> features, Classes.Classes classData) {
            var manager = new ValidationsManager(classData);

            features.SelectMany(FindValidationPluginTypes).ToList()
            .ForEach(manager.AddValidation);

            return manager;
        }

        /// <summary>
        /// Finds exported IValidationPlugin types in the assembly named by the feature's plugin
        /// file. At least one is required, and each must have a public parameterless constructor.
        /// </summary>
        private static IEnumerable<Type> FindValidationPluginTypes(Feature feature) {
            var dllName = ReadDllNameFromPluginFile(feature);
            var types = AssemblyCache.GetAssemblyFromFeature(feature, dllName).GetExportedTypes()
                                                  .Where(t => typeof(IValidationPlugin).IsAssignableFrom(t));

            types.Any().ThrowOnFalse(() => new Exception("No implementation of {0} found with the plugin assembly".FormatInvariant(nameof(IValidationPlugin))));
            types.Select(t => t.GetConstructor(Type.EmptyTypes))
                    .Any(c => c == null).ThrowOnTrue(() => new Exception("No default constructor for a {0}.".FormatInvariant(nameof(IValidationPlugin))));
            return types;
        }

        /// <summary>
        /// Returns the first line of the plugin file that is not blank after trimming. For example,
        /// the lines "", "  " and " Foo.dll " give "Foo.dll". Reaching the end of the file without
        /// such a line throws.
        /// </summary>
        private static string ReadDllNameFromPluginFile(Feature feature) {
            var theStream = Helpers.ThrowOnFailure(
                () => ((ReadableFileEntry)feature.Contents[PackageConstants.Features.Any.PluginsFile]).OpenFile(),
                () => new Exception("Unable to locate a {0} file in the feature.".FormatInvariant(PackageConstants.Features.Any.PluginsFile)));

            string pluginDllFile = string.Empty;
            using (var reader = new StreamReader(theStream, Encoding.UTF8)) {
                do {
                    var theLine = reader.ReadLine();
                    theLine.ThrowOnNull(() => new Exception("No plugin DLL specified in the {0} file of the feature.".FormatInvariant(PackageConstants.Features.Any.PluginsFile)));
                    pluginDllFile = theLine.Trim();
                } while (pluginDllFile == string.Empty);
            }
            return pluginDllFile;
        }

        /// <summary>
        /// Returns every non-blank line, trimmed and in file order. An empty or blank-only file
        /// gives an empty list.
        /// </summary>
        private static List<string> ReadDllNamesFromPluginFile(Feature feature) {
            var theStream = Helpers.ThrowOnFailure(
                () => ((ReadableFileEntry)feature.Contents[PackageConstants.Features.Any.PluginsFile]).OpenFile(),
                () => new Exception("Unable to locate a {0} file in the feature.".FormatInvariant(PackageConstants.Features.Any.PluginsFile)));

            List<string> pluginDllFiles = new List<string>();

            using (var reader = new StreamReader(theStream, Encoding.UTF8)) {
                string dllPath;
                do {
                    dllPath = reader.ReadLine();
                    dllPath = dllPath?.Trim();
                    if (dllPath != null && dllPath.Length > 0) {
                        pluginDllFiles.Add(dllPath);
                    }
                } while (dllPath != null);
            }
            return pluginDllFiles;
        }

        #region IValidatable

        /// <summary>
        /// Equality is by reference, so two CAFs loaded from identical data are not equal.
        /// </summary>
        public override bool Equals(object obj) {
            if (obj == null) {
                return false;
            }
            return ReferenceEquals(this, obj);
        }

        /// <summary>
        /// The per-instance Guid stays fixed for the object's lifetime, which keeps hashing in line
        /// with reference equality.
        /// </summary>
        public override int GetHashCode() {
            return UniqueIdentifier.GetHashCode();
        }

        /// <summary>
        /// A reference comparison: two null operands are equal, and a null and a CAF are not.
        /// </summary>
        public static bool operator ==(Caf a, Caf b) {
            return ReferenceEquals(a, b);
        }

        public static bool operator !=(Caf a, Caf b) {
            return !(a == b);
        }

        #endregion IValidatable

        #region DeviceVersion

        internal DeviceModel GetDeviceModel(Object o) {
            // Root devices are recognized by their reference; every other object is looked up as a
            // child device.
            if (Ref.IsRootDeviceRef(o.Reference)) {
                return GetRootDeviceModel(o);
            }
            else {
                return GetChildDeviceModel(o);
            }
        }

        /// <summary>
        /// The model name comes from ModelName when the object's class defines it, otherwise from
        /// ProductName, and otherwise this throws. It returns the first model with that name and
        /// the object's DMCS and ACS versions, or null.
        /// </summary>
        private DeviceModel GetRootDeviceModel(Object o) {
            string modelName;

            var properties = ClassData.GetProperties(o.ClassId).ToList();

            if (properties.Any(p => p.Id == AttributeSet.ModelName)) {
                modelName = o.Properties[AttributeSet.ModelName].AsString().Value;
            }
            else if (properties.Any(p => p.Id == AttributeSet.ProductName)) {
                modelName = o.Properties[AttributeSet.ProductName].AsString().Value;
            }
            else {
                throw new Exception("Unable to determine the model name.");
            }

            int dmcs = o.Properties[AttributeSet.DmcsVersion].AsUnsignedByte().Value;
            int acs = o.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value;
            return DeviceModels.Where(m => m.ModelName == modelName && m.DMCSVersion == dmcs && m.ACSVersion == acs).FirstOrDefault();
        }

        /// <summary>
        /// IntegratedOpenMimic children are matched using normalized DMCS versions.
        /// JalberioSaBusIntegration children map to the generic interface model whose child class
        /// is that class. Other children match on the first of ModelName, ProductName or ModuleType
        /// that their class marks archived or configurable. Name matches ignore versions, and
        /// ModuleType compares upper-case hex text with the model Guid. If none of these applies,
        /// the result is null.
        /// </summary>
        private DeviceModel GetChildDeviceModel(Object o) {
            if (o.ClassId == ClassSet.IntegratedOpenMimic) {
                return GetChildIOMDeviceModel(o);
            }
            if (o.ClassId == ClassSet.JalberioSaBusIntegration) {
                return DeviceModels.Where(m => m.IsGenericInterface && m.ClassWhenChild == ClassSet.JalberioSaBusIntegration).FirstOrDefault();
            }

            var properties = ClassData.GetProperties(o.ClassId).ToList();
            if (properties.Any(p => p.Id == AttributeSet.ModelName && (p.Archive == true || p.Configurable == true))) {
                string modelName = o.Properties[AttributeSet.ModelName].AsString().Value;
                return DeviceModels.Where(m => m.ModelName == modelName).FirstOrDefault();
            }
            else if (properties.Where(p => p.Id == AttributeSet.ProductName && (p.Archive == true || p.Configurable == true)).Any()) {
                string modelName = o.Properties[AttributeSet.ProductName].AsString().Value;
                return DeviceModels.Where(m => m.ModelName == modelName).FirstOrDefault();
            }
            else if (properties.Where(p => p.Id == AttributeSet.ModuleType && (p.Archive == true || p.Configurable == true)).Any()) {
                string guid = o.Properties[AttributeSet.ModuleType].AsHexBinary().Value.ToString().ToUpperInvariant();
                return DeviceModels.Where(m => m.Guid == guid).FirstOrDefault();
            }
            return null;
        }

        /// <summary>
        /// The IOM's ProductName and its root device's DMCS version select the model. Both DMCS
        /// values are normalized, and among several matches the newest package wins.
        /// </summary>
        private DeviceModel GetChildIOMDeviceModel(Object o) {
            string modelName = o.Properties[AttributeSet.ProductName].AsString().Value;
            string rootReference = Ref.GetDeviceRef(o.Reference);
            int dmcs = o.Objects[rootReference].Properties[AttributeSet.DmcsVersion].AsUnsignedByte().Value;

            int normalizedDmcs = NormalizeDMCS(dmcs);
            return DeviceModels.Where(m => (m.ModelName == modelName) && m.DMCSVersion != null && NormalizeDMCS(m.DMCSVersion.Value) == normalizedDmcs).OrderByDescending(k => k.PackageTimestamp).FirstOrDefault();
        }

        /// <summary>
        /// Values up to 64 count as 65: 60, 64 and 65 all give 65, while 66 stays 66.
        /// </summary>
        private int NormalizeDMCS(int dmcs) {
            return dmcs <= 64 ? 65 : dmcs;
        }

        #endregion

        /// <summary>
        /// Builds a separate cached source for another locale without changing Locale, Translations
        /// or the object state.
        /// </summary>
        public ITranslationSource GetTranslation(LocaleSet locale) {
            string displayString = Helpers.ThrowOnFailure(() => locale.GetDisplayString(), () => new Exception("Unable to retrieve the locale display string for the requested locale."));
            return Helpers.ThrowOnFailure(() => new CachedTranslationSource(TranslationPlugin.GetTranslationSource(displayString, new FileSources(TranslationFeature.Contents)), 200), () => new Exception("Unable to load the translations for the locale {0}.".FormatInvariant(displayString)));
        }

        /// <summary>
        /// Each step creates the default CAF of its target version. It replaces that CAF's device
        /// with a copy of the previous step's device tree. Then it restores the target's ACS and
        /// standards version values. The result of the last step is returned.
        /// </summary>
        public Caf Upgrade(int deviceFamily, int deviceVersion, String standardsVersion, PackageManager packageManager) {
            // Builds the 65/65/10.5 default CAF; any constructor failure is wrapped with a message
            // naming that target.
            Caf UpgradeCafTo105(Caf oldCaf) {
                Caf newCaf = null;
                try {
                    newCaf = new Caf(65, 65, "10.5", packageManager);
                }
                catch (Exception ex) {
                    throw new Exception("There was a problem creating the 65/65/10.5 default CAF.", ex);
                }

                if (newCaf != null) {
                    // The target's standards version is read before the device is replaced,
                    // because the copied control sequence brings the old value along.
                    String controlSequenceName = newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value;

                    // The default device and its subtree are replaced by a new root with the old
                    // device's class and instance, which is then filled recursively from the old
                    // tree.
                    newCaf.Device.Object.Delete(true);
                    newCaf.Objects.Add(null, oldCaf.Device.Object.ClassId, oldCaf.Device.Object.Instance);
                    CopyObjectAndAnyChildrenTo105(newCaf.Device.Object, oldCaf.Device.Object);

                    // The copy brought over the old ACS version, so it is set to the target value.
                    newCaf.Device.Object.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value = 65;
                    newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value = controlSequenceName;
                }

                return newCaf;
            }

            // Copies the instance and every property except UpgradeDownload and ObjectReference.
            // It then recreates each child with the same class and instance and recurses into it.
            void CopyObjectAndAnyChildrenTo105(Object newCafObj, Object oldCafObj) {
                newCafObj.Instance = oldCafObj.Instance;
                newCafObj.SetFromElement(
                    oldCafObj.GetElement(null, false, attr => ((int)attr) != (int)AttributeSet.UpgradeDownload && attr != AttributeSet.ObjectReference),
                    null);
                foreach (var child in oldCafObj.Children) {
                    ClassSet newClass = child.ClassId;
                    int newInstance = child.Instance;

                    // Device here is this CAF's device, not newCaf's. For a JalberioFec device,
                    // the ActivitySequencer with instance 1 is recreated as a BooleanOutput with
                    // the same instance and copied properties.
                    if (Device.Object.ClassId == ClassSet.JalberioFec && newClass == ClassSet.ActivitySequencer && newInstance == 1) {
                        newClass = ClassSet.BooleanOutput;
                    }

                    Object newChild = newCafObj.Add(newClass, newInstance);
                    CopyObjectAndAnyChildrenTo105(newChild, child);
                }
            }

            Caf UpgradeCafTo106(Caf oldCaf) {
                Caf newCaf = null;
                try {
                    newCaf = new Caf(65, 66, "10.6", packageManager);
                }
                catch (Exception ex) {
                    throw new Exception("There was a problem creating the 65/66/10.6 default CAF.", ex);
                }

                if (newCaf != null) {
                    String controlSequenceName = newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value;

                    newCaf.Device.Object.Delete(true);
                    newCaf.Objects.Add(null, oldCaf.Device.Object.ClassId, oldCaf.Device.Object.Instance);
                    CopyObjectAndAnyChildrenTo106(newCaf.Device.Object, oldCaf.Device.Object);

                    newCaf.Device.Object.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value = 66;
                    newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value = controlSequenceName;

                    // SecondarySchedule objects with Format member 1 have their legacy password
                    // decoded, salted with 32 random bytes and stored as a Base64 SHA-256 hash.
                    // The salt is kept as 64 upper-case hex characters. Objects with any other
                    // format have the password cleared.
                    foreach (Object o in newCaf.Objects.Where(o => o.ClassId == ClassSet.SecondarySchedule)) {
                        if (o.Properties[AttributeSet.Format].AsEnum().Value.Member == 1) {
                            string password = LegacyDisplayPasswordDecode(o.Properties[AttributeSet.DisplayPassword].AsString().Value);
                            byte[] salt = new byte[32];
                            using (var random = RandomNumberGenerator.Create()) {
                                random.GetBytes(salt);
                            }
                            String saltString = String.Concat(salt.Select(x => x.ToString("X2")).ToArray());
                            string hashString = HashAndBase64(password, salt);

                            o.Properties[AttributeSet.DisplayPassword].AsString().Value = hashString;
                            o.Properties[AttributeSet.Salt].AsHexBinary().Value = new HexBinary(saltString);
                        }
                        else {
                            o.Properties[AttributeSet.DisplayPassword].AsString().Value = "";
                        }
                    }
                }

                return newCaf;
            }

            void CopyObjectAndAnyChildrenTo106(Object newCafObj, Object oldCafObj) {
                newCafObj.Instance = oldCafObj.Instance;
                // Same copy rule as the 10.5 step, without any class change for children.
                newCafObj.SetFromElement(oldCafObj.GetElement(null, false, attr => ((int)attr) != (int)AttributeSet.UpgradeDownload && attr != AttributeSet.ObjectReference), null);
                foreach (var child in oldCafObj.Children) {

                    ClassSet newClass = child.ClassId;
                    int newInstance = child.Instance;

                    Object newChild = newCafObj.Add(newClass, newInstance);
                    CopyObjectAndAnyChildrenTo106(newChild, child);
                }
            }

            // Builds the 65/67/10.7 default CAF and copies the previous tree into it.
            Caf UpgradeCafTo107(Caf oldCaf) {
                Caf newCaf = null;
                try {
                    newCaf = new Caf(65, 67, "10.7", packageManager);
                }
                catch (Exception ex) {
                    throw new Exception("There was a problem creating the 65/67/10.7 default CAF.", ex);
                }

                if (newCaf != null) {
                    string caseceaceName = newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value;

                    newCaf.Device.Object.Delete(true);
                    newCaf.Objects.Add(null, oldCaf.Device.Object.ClassId, oldCaf.Device.Object.Instance);
                    CopyObjectAndAnyChildrenTo107(newCaf.Device.Object, oldCaf.Device.Object);

                    if (newCaf.Device.Object.ClassId == ClassSet.JalberioVavFc) {
                        newCaf.Objects.Add(newCaf.Device.Object, ClassSet.JalberioVavBasic, 3).Properties[AttributeSet.SchedFormat].AsUnsignedShort().Value = oldCaf.Device.Object.Properties[AttributeSet.TransitionRate].AsUnsignedShort().Value;
                    }

                    newCaf.Device.Object.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value = 67;
                    newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value = caseceaceName;
                }

                return newCaf;
            }

            void CopyObjectAndAnyChildrenTo107(Object newCafObj, Object oldCafObj) {
                newCafObj.Instance = oldCafObj.Instance;
                // TransitionRate is also left out here. On this device class it is moved instead
                // into the SchedFormat property of a new child of class JalberioVavBasic with
                // instance 3.
                newCafObj.SetFromElement(oldCafObj.GetElement(null, false,
                    attr => ((int)attr) != (int)AttributeSet.UpgradeDownload &&
                    attr != AttributeSet.ObjectReference &&
                    ((int)attr) != (int)AttributeSet.TransitionRate)
                    , null);
                foreach (var child in oldCafObj.Children) {
                    ClassSet newClass = child.ClassId;
                    int newInstance = child.Instance;
                    // ActivitySequencer instance 1 and its whole subtree are left out of the
                    // upgraded CAF.
                    if (newClass == ClassSet.ActivitySequencer && newInstance == 1) {
                        continue;
                    }
                    Object newChild = newCafObj.Add(newClass, newInstance);

                    CopyObjectAndAnyChildrenTo107(newChild, child);
                }
            }

            // Plain copy step to 65/68/10.8, with no class or property changes beyond the ACS and
            // standards version values.
            Caf UpgradeCafTo108(Caf oldCaf) {
                Caf newCaf = null;
                try {
                    newCaf = new Caf(65, 68, "10.8", packageManager);
                }
                catch (Exception ex) {
                    throw new Exception("There was a problem creating the 65/68/10.8 default CAF.", ex);
                }

                if (newCaf != null) {
                    String controlSequenceName = newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value;

                    newCaf.Device.Object.Delete(true);
                    newCaf.Objects.Add(null, oldCaf.Device.Object.ClassId, oldCaf.Device.Object.Instance);
                    CopyObjectAndAnyChildrenTo108(newCaf.Device.Object, oldCaf.Device.Object);

                    newCaf.Device.Object.Properties[AttributeSet.AcsVersion].AsUnsignedByte().Value = 68;
                    newCaf.ControlSequences.First().Object.Properties[AttributeSet.StandardsVersion].AsString().Value = controlSequenceName;
                }

                return newCaf;
            }

            void CopyObjectAndAnyChildrenTo108(Object newCafObj, Object oldCafObj) {
                newCafObj.Instance = oldCafObj.Instance;
                newCafObj.SetFromElement(oldCafObj.GetElement(null, false, attr => (int)attr != (int)AttributeSet.UpgradeDownload && attr != AttributeSet.ObjectReference), null);
                foreach (var child in oldCafObj.Children) {
                    ClassSet newClass = child.ClassId;
                    int newInstance = child.Instance;
                    Object newChild = newCafObj.Add(newClass, newInstance);
                    CopyObjectAndAnyChildrenTo108(newChild, child);
                }
            }

            // Accepts only family 65 with one of the exact pairs 64/10.4, 65/10.5, 66/10.6,
            // 67/10.7 or 68/10.8.
            bool ValidateDeviceVersion(int family, int version, String standards) {
                if (family == 65) {
                    if (version == 64 && standards == "10.4") {
                        return true;
                    }
                    if (version == 65 && standards == "10.5") {
                        return true;
                    }
                    if (version == 66 && standards == "10.6") {
                        return true;
                    }
                    if (version == 67 && standards == "10.7") {
                        return true;
                    }
                    if (version == 68 && standards == "10.8") {
                        return true;
                    }
                }

                return false;
            }

            // Both ends must be supported pairs and the target version must be strictly higher.
            // Otherwise the message names the requested path.
            if (!ValidateDeviceVersion(Device.Family, Device.Version, StandardsVersion) ||
                 !ValidateDeviceVersion(deviceFamily, deviceVersion, standardsVersion) ||
                 deviceVersion <= Device.Version) {
                throw new Exception("CAF upgrade failed! Currently only 65/64/10.4 -> 65/65/10.5 -> 65/66/10.6 -> 65/67/10.7 -> 65/68/10.8 CAF upgrade is supported. " +
                    string.Format("You tried to upgrade {0}/{1}/{2} -> {3}/{4}/{5}.", Device.Family, Device.Version, StandardsVersion, deviceFamily, deviceVersion, standardsVersion));
            }

            // The conditions test this CAF's original version, not the intermediate result, so
            // each step from the current version to the target runs in turn. Upgrading 64 to 67
            // runs the 10.5, 10.6 and 10.7 steps and skips 10.8; upgrading 66 to 68 runs only the
            // 10.7 and 10.8 steps.
            Caf oldCaf = this;
            if (Device.Version == 64 && deviceVersion >= 65) {
                oldCaf = UpgradeCafTo105(oldCaf);
            }

            if (Device.Version <= 65 && deviceVersion >= 66) {
                oldCaf = UpgradeCafTo106(oldCaf);
            }

            if (Device.Version <= 66 && deviceVersion >= 67) {
                oldCaf = UpgradeCafTo107(oldCaf);
            }

            if (Device.Version <= 67 && deviceVersion >= 68) {
                oldCaf = UpgradeCafTo108(oldCaf);
            }

            return oldCaf;
        }

        /// <summary>
        /// Hashes the UTF-8 password bytes followed by the salt bytes with SHA-256 and returns
        /// Base64; the 32-byte hash gives 44 characters.
        /// </summary>
        internal static string HashAndBase64(string password, byte[] salt) {
            byte[] hash;
            using (var crypt = SHA256.Create()) {
                hash = crypt.ComputeHash(Encoding.UTF8.GetBytes(password).Append(salt).ToArray());
            }
            return Convert.ToBase64String(hash);
        }

        /// <summary>
        /// Shifts every character up by the string length modulo 16, using 1 when the length is a
        /// multiple of 16. For "abc" the shift is 3, giving "def". A 16-character string shifts by
        /// 1, and an empty string stays empty.
        /// </summary>
        internal static string LegacyDisplayPasswordDecode(string oldPass) {

            char[] oldPassArray = oldPass.ToCharArray();
            char[] newPassArray = new char[oldPass.Length];
            int value = 0;
            if (!oldPass.IsEmpty()) {
                value = oldPass.Length % 16;
                if (value <= 0) {
                    value = 1;
                }
            }
            for (int i = 0; i < oldPass.Length; i++) {
                newPassArray[i] = (char)(oldPassArray[i] + value);
            }
            return new string(newPassArray);
        }

        public UndoStack UndoRedo {
            // Undo history lives on ObjectsState, which each constructor creates anew.
            get { return ObjectsState.UndoRedo; }
        }
    }
}
