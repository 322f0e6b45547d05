using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Xml;
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    /// <summary>
    /// A class that represents a generic interface on a garvevex controller.
    /// </summary>
    public class GenericInterfaceModel
    {
        /// <summary>
        /// The Interface element of the generic interface.
        /// </summary>
        internal InterfaceElement Element { get; }
        /// <summary>
        /// The feature that represents the generic interface.
        /// </summary>
        public Feature Feature { get; }
        /// <summary>
        /// The name of the interface on the controller.
        /// </summary>
        public string InterfaceName => Element.Name;
        /// <summary>
        /// The interface's revision.
        /// </summary>
        public ushort InterfaceRevision => Element.Revision;
        /// <summary>
        /// The default device name prefix that the interface requires.
        /// </summary>
        public string DevicePrefix => Element.Points.DefaultPrefix;
        /// <summary>
        /// Attribute definitions keyed by id, built on first read and cached for the life of the
        /// model. Point templates look their attribute references up here, so a duplicate id keeps
        /// the last definition read.
        /// </summary>
        private IOneToOneReadOnlyDictionary<string, AttributeElement> AttributeElements
        {
            get
            {
                // The cache is filled only once. If the definitions are missing, it stays empty
                // rather than null, so later reads never retry.
                if (attributeElements == null)
                {
                    attributeElements = new OneToOneDictionary<string, AttributeElement>();
                    // An interface with no definitions section still yields an empty dictionary
                    // instead of failing.
                    if (Element?.Definitions?.Definitions == null)
                        return attributeElements.AsReadOnly();
                    foreach (var definition in Element.Definitions.Definitions)
                    {
                        // Only attribute definitions are collected, and every other definition
                        // kind is skipped.
                        if (definition is AttributeElement attributeElement)
                            attributeElements[attributeElement.Id] = attributeElement;
                    }
                }
                return attributeElements.AsReadOnly();
            }
        }
        private OneToOneDictionary<string, AttributeElement> attributeElements;
        /// <summary>
        /// Point templates keyed by element id, cached on first read. Presets resolve their point
        /// overrides against these keys.
        /// </summary>
        private IOneToOneReadOnlyDictionary<string, GenericPointModel> Points
        {
            get
            {
                if (points == null)
                {
                    points = new OneToOneDictionary<string, GenericPointModel>();
                    // These templates are fresh instances built by the iterator, not the ones
                    // later callers of PointTemplates will receive.
                    foreach (var point in PointTemplates)
                        points[point.Element.Id] = point;
                }
                return points.AsReadOnly();
            }
        }
        private OneToOneDictionary<string, GenericPointModel> points;
        /// <summary>
        /// An iterator of the point templates of the generic interface.
        /// </summary>
        public IEnumerable<GenericPointModel> PointTemplates
        {
            get
            {
                // Every enumeration builds new model objects, so callers that keep references get
                // independent copies. Point kinds other than input and output are silently
                // skipped.
                foreach (PointsPrototypeElement point in Element.Points.Points)
                {
                    if (point is InputElement input)
                        yield return new GenericInputPointModel(input, AttributeElements);
                    else if (point is OutputElement output)
                        yield return new GenericOutputPointModel(output, AttributeElements);
                }
            }
        }
        /// <summary>
        /// An iterator of the presets that the interface is defined with.
        /// </summary>
        public IEnumerable<Preset> Presets
        {
            get
            {
                // Presets are built once and cached, so later reads return the same Preset
                // instances.
                if (presets == null)
                {
                    presets = new List<Preset>();
                    // Each preset is given both the id lookup and a fresh template sequence, so
                    // its overrides start from unmodified templates.
                    foreach (PresetElement preset in Element.Applications.Presets)
                        presets.Add(new Preset(preset, Points, PointTemplates));
                }
                foreach (Preset preset in presets)
                    yield return preset;
            }
        }
        private List<Preset> presets;
        /// <summary>
        /// Determines the firmware revision lower bound matching rules that the interface should be targeted at.
        /// </summary>
        public FirmwareRevisionMatchRule FirmwareRevisionLowerBoundRule
        {
            get
            {
                // An exact firmware match takes priority over any range, and is treated as an
                // inclusive bound on both ends.
                if (Element?.Device?.FirmwareRevision?.ExactMatch != null)
                    return FirmwareRevisionMatchRule.Inclusive;
                // With no exact match and no minimum, the lower bound is not used, and the bound
                // value reads as an empty string.
                if (Element?.Device?.FirmwareRevision?.Range?.Minimum == null)
                    return FirmwareRevisionMatchRule.DoNotUse;
                return Element.Device.FirmwareRevision.Range.Minimum.IsExclusive ? FirmwareRevisionMatchRule.Exclusive : FirmwareRevisionMatchRule.Inclusive;
            }
        }
        /// <summary>
        /// Determines the firmware revision borders of the generic interface's target.
        /// </summary>
        public string FirmwareRevisionLowerBound
        {
            get
            {
                // The exact match value doubles as both the lower and the upper bound.
                if (Element?.Device?.FirmwareRevision?.ExactMatch != null)
                    return Element.Device.FirmwareRevision.ExactMatch.Value;
                return Element?.Device?.FirmwareRevision?.Range?.Minimum?.Value ?? "";
            }
        }
        /// <summary>
        /// Determines the firmware revision upper bound matching rules that the interface should be targeted at.
        /// </summary>
        public FirmwareRevisionMatchRule FirmwareRevisionUpperBoundRule
        {
            get
            {
                // The same exact-match rule is applied as on the lower bound, so both sides agree.
                if (Element?.Device?.FirmwareRevision?.ExactMatch != null)
                    return FirmwareRevisionMatchRule.Inclusive;
                if (Element?.Device?.FirmwareRevision?.Range?.Maximum == null)
                    return FirmwareRevisionMatchRule.DoNotUse;
                return Element.Device.FirmwareRevision.Range.Maximum.IsExclusive ? FirmwareRevisionMatchRule.Exclusive : FirmwareRevisionMatchRule.Inclusive;
            }
        }
        /// <summary>
        /// Determines the firmware revision borders of the generic interface's target.
        /// </summary>
        public string FirmwareRevisionUpperBound
        {
            get
            {
                // An exact match makes the upper bound equal to the lower bound.
                if (Element?.Device?.FirmwareRevision?.ExactMatch != null)
                    return Element.Device.FirmwareRevision.ExactMatch.Value;
                return Element?.Device?.FirmwareRevision?.Range?.Maximum?.Value ?? "";
            }
        }
        /// <summary>
        /// Determines the target model name of the generic interface.
        /// </summary>
        public string ModelName
        {
            get
            {
                // The exact model name wins over a prefix. If neither is present, the result is an
                // empty string and ModelNameRule reports DoNotUse.
                var ret = Element?.Device?.ModelName?.ExactMatch?.Value;
                if (ret == null)
                    ret = Element?.Device?.ModelName?.Prefix?.Value ?? "";
                return ret;
            }
        }
        /// <summary>
        /// Determines the matching rule that should be used to compare model names.
        /// </summary>
        public ModelNameMatchingRule ModelNameRule
        {
            get
            {
                // This order must stay in step with ModelName, which prefers the exact match the
                // same way.
                if (Element?.Device?.ModelName?.ExactMatch != null)
                    return ModelNameMatchingRule.ExactMatch;
                if (Element?.Device?.ModelName?.Prefix != null)
                    return ModelNameMatchingRule.PrefixMatch;
                return ModelNameMatchingRule.DoNotUse;
            }
        }
        /// <summary>
        /// The matching vendor id of the generic interface.
        /// </summary>
        public ushort VendorId => (ushort)Element.Device.Vendor.Number;
        /// <summary>
        /// The matching hosted reset check.
        /// </summary>
        public ushort HostedResetCheckAttributeClass => Element?.Device?.HostedResetCheckAttribute?.Class ?? 127;
        /// <summary>
        /// The matching hosted reset check.
        /// </summary>
        public int HostedResetCheckAttributeBACnetInstance => (int?)Element?.Device?.HostedResetCheckAttribute?.BACnetInstance ?? 0;
        /// <summary>
        /// The matching hosted reset check.
        /// </summary>
        public uint HostedResetCheckAttributeProperty => Element?.Device?.HostedResetCheckAttribute?.Property ?? 0;
        /// <summary>
        /// The schema version major revision.
        /// </summary>
        public int SchemaMajorVersion { get; }
        /// <summary>
        /// The schema version minor revision.
        /// </summary>
        public int SchemaMinorVersion { get; }
        /// <summary>
        /// The default constructor. Creates a new instance using the given feature.
        /// </summary>
        /// <param name="feature">The feature that the generic interface will be created from.</param>
        internal GenericInterfaceModel(Feature feature)
        {
            Feature = feature;
            // The package must hold the info file as a readable file entry. A missing entry or a
            // directory entry stops construction with the package name in the message.
            var infoFile = feature.Contents[PackageConstants.Features.GenericInterfaceInfo.InfoXmlPath];
            if (infoFile == null)
                throw new Exception($"Unable to find a {PackageConstants.Features.GenericInterfaceInfo.InfoXmlPath} file in the generic interface model: {feature.PackageIdentifier["name", false]}");
            if (!infoFile.IsFile)
                throw new Exception($"Unable to open a {PackageConstants.Features.GenericInterfaceInfo.InfoXmlPath} file in the generic interface model as the entry is not a file: {feature.PackageIdentifier["name", false]}");
            // The stream is only needed while parsing, and the XML is fully read before it is
            // disposed.
            using (var infoStream = (infoFile as ReadableFileEntry).OpenFile())
            {
                var infoNode = XmlProcessor.Read(infoStream);
                // The root is parsed with no parent. If the root is not an interface element,
                // Element is null and the next line throws.
                Element = GenericInterfaceElementFactory.Create(null, infoNode) as InterfaceElement;
                var schemaVersion = Element.SchemaVersion;
                // The schema version must be exactly two dot-separated parts. For example, "2.5"
                // gives major 2 and minor 5, while "2" or "2.5.1" is rejected.
                var schemaVersionTokens = schemaVersion.Split('.');
                if (schemaVersionTokens.Length != 2)
                    throw new Exception("Unable to determine the generic interface's schema version: " + schemaVersion);
                SchemaMajorVersion = schemaVersionTokens[0].ToInt32();
                SchemaMinorVersion = schemaVersionTokens[1].ToInt32();
            }
        }
        /// <inheritdoc/>
        public override string ToString()
            => $"{InterfaceName} @ {InterfaceRevision}";
    }
}
