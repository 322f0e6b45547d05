using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Version = System.Version;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
  /// <summary>
  /// Public implementation of IControlDataCache.  Handles discovery of package(s) and
  /// caches device feature instances (child clases) as they are loaded.
  /// </summary>
  public class ControlDataCache : IControlDataCache
  {
    /// <summary>
    /// Number of cache hits achieved
    /// </summary>
    internal int _CacheHits = 0;

    /// <summary>
    /// Current package version.  Will only read this version, although
    /// multiple packages can provide (potentially the same) data.
    /// </summary>
    private const string PackageVersion = "3.0";

    /// <summary>
    /// Feature id for device-info feature packages
    /// </summary>
    private const string DeviceInfoFeature = "device-info";

    /// <summary>
    /// Feature id of all packages that hold FEC images
    /// </summary>
    private const string DeviceImagesFeature = "device-images";

    /// <summary>
    /// Feature id of all packages that hold FEC radio images
    /// </summary>
    private const string RadioImagesFeature = "radio-images";

    /// <summary>
    /// Feature id of all packages holding interface images
    /// </summary>
    private const string InterfaceImagesFeature = "device-interface-images";

    /// <summary>
    /// Feature id of all packages holding display language localization data
    /// </summary>
    private const string DisplayLanguageFeature = "display-language";

    /// <summary>
    /// Value of domain field for control
    /// </summary>
    private const string ControlDomain = "control";

    /// <summary>
    /// Value of type field for device packages (device info)
    /// </summary>
    private const string DevicePackageType = "device";

    /// <summary>
    /// Value of type field for device image packages
    /// </summary>
    private const string DeviceImagePackageType = "device-image";

    /// <summary>
    /// Value of tyer field for device common packages
    /// </summary>
    private const string DeviceCommonPackageType = "device-common";

    /// <summary>
    /// Value of type field for radio image packages
    /// </summary>
    private const string RadioImagePackageType = "radio-image";

    /// <summary>
    /// Value of type field for interface image packages
    /// </summary>
    private const string InterfaceImagePackageType = "device-interface-image";

    /// <summary>
    /// Value of type field for display language data
    /// </summary>
    private const string DisplayLanguagePackageType = "display-language";

    /// <summary>
    /// The key holding the device image version as a unique identifier
    /// </summary>
    internal const string DeviceVersionKey = "device-version";

    /// <summary>
    /// The key holding the device family as a unique identifier
    /// </summary>
    internal const string DeviceFamilyKey = "device-family";

    /// <summary>
    /// Unique identifier name for interface name
    /// </summary>
    internal const string InterfaceNameKey = "interface-name";

    /// <summary>
    /// Unique identifier name for interface revision
    /// </summary>
    internal const string InterfaceRevisionKey = "interface-revision";

    /// <summary>
    /// Unique identifier for radio type
    /// </summary>
    internal const string RadioTypeKey = "radio-type";

    /// <summary>
    /// Unique identifier for radio coprocessor version
    /// </summary>
    internal const string RadioCoprocessorKey = "coprocessor-version-suffix";

    /// <summary>
    /// Name of unique key holding the image version
    /// </summary>
    private const string ImageVersionKey = "image-version";

    /// <summary>
    /// Name of the package key holding the device model name
    /// </summary>
    internal const string DeviceModelKey = "model";

    /// <summary>
    /// The key holding the device type
    /// </summary>
    internal const string DeviceTypeKey = "device-type";

    /// <summary>
    /// Name of the package type unique identifier key
    /// </summary>
    private const string PackageTypeKey = "type";

    /// <summary>
    /// Name of domain unique identifier key, value is standard as <see cref="ControlDomain"/>
    /// </summary>
    private const string PackageDomainKey = "domain";

    /// <summary>
    /// Cache of all features we have loaded.  Key for this map is a 2-tuple, first the package id,
    /// second is the feature id.  Both unique identifiers.
    /// </summary>
    private readonly ConcurrentDictionary<(UniqueIdentifier, UniqueIdentifier), DeviceFeature> Cache = new ConcurrentDictionary<(UniqueIdentifier, UniqueIdentifier), DeviceFeature>();

    /// <summary>
    /// Package manager instance, will know about all device packages installed
    /// </summary>
    private readonly PackageManager Packages;

    /// <summary>
    /// Logger instance for this class.
    /// </summary>
    private readonly ILogger Log;

    /// <summary>
    /// Logger instance slaved off the logger factory
    /// </summary>
    private readonly ILogger FeatureLog;

    /// <summary>
    /// Create a new instance of the device cache on top of the given package manager.
    /// </summary>
    /// <param name="packageManager">Package manager that knows the installed packages</param>
    /// <param name="loggerFactory">Logger factory to create specified loggers</param>
    public ControlDataCache(PackageManager packageManager, ILoggerFactory loggerFactory)
    {
      Packages = packageManager;
      // Two loggers: one for this cache and one under the DeviceFeature category, which is handed
      // to every parsed feature.
      Log = loggerFactory.CreateLogger<ControlDataCache>();
      FeatureLog = loggerFactory.CreateLogger<DeviceFeature>();
    }

    /// <summary>
    /// Determine what the device info will be - the latest version that has device info data.
    /// </summary>
    /// <param name="modelName">Model to search on</param>
    /// <returns>Data, or null if not found</returns>
    public DeviceInfoFeature GetLatestDeviceInfoWithoutVersion(string modelName)
    {
      // Matches every device-info feature for the model at any device version; the package manager
      // picks the latest.
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DevicePackageType, true);
      key.Add(DeviceModelKey, modelName, true);

      // now, find the correct instance of feature
      Feature feature = Packages.GetLatestFeatureByIdentifier(PackageVersion, DeviceInfoFeature, key);

      // test - if not found, exit
      if (feature is null)
      {
        return null;
      }

      // otherwise, use the parser helper
      return ParseFeatureWithCache(feature, ParseDeviceInfo);
    }

    /// <inheritdoc cref="IControlDataCache.GetLatestDeviceInfoAtVersion(DeviceIdentifier)"/>
    public DeviceInfoFeature GetLatestDeviceInfoAtVersion(DeviceIdentifier identifier)
    {
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DevicePackageType, true);
      // Device version is matched as its decimal text, so the package key must use the same
      // formatting.
      key.Add(DeviceVersionKey, identifier.DeviceVersion.ToString(), true);
      key.Add(DeviceModelKey, identifier.ModelName, true);

      // now, find the correct instance of feature
      Feature feature = Packages.GetLatestFeatureByIdentifier(PackageVersion, DeviceInfoFeature, key);

      // test - if not found, exit
      if (feature is null)
      {
        return null;
      }

      // otherwise, use the parser helper
      return ParseFeatureWithCache(feature, ParseDeviceInfo);
    }

    /// <inheritdoc cref="IControlDataCache.GetLatestDeviceImageAtVersion(DeviceIdentifier)"/>
    public DeviceImageFeature GetLatestDeviceImageAtVersion(DeviceIdentifier identifier)
    {
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DeviceImagePackageType, true);
      key.Add(DeviceVersionKey, identifier.DeviceVersion.ToString(), true);
      key.Add(DeviceModelKey, identifier.ModelName, true);

      // now, find the correct instance of feature then downselect
      var features = Packages.GetLatestUniqueFeaturesByIdentifier(PackageVersion, DeviceImagesFeature, key)
         .Where(f => f.PackageIdentifier.HasUniqueKey(ImageVersionKey));

      // Also downselect once more by image version
      var special = new Dictionary<Version, Feature>();
      foreach (var f in features)
      {
        // A feature whose image-version value does not parse as a Version is skipped silently. Two
        // features with the same parsed version collide, and the later one in enumeration order
        // wins.
        var imgv = f.PackageIdentifier[ImageVersionKey, true]?.FirstOrDefault();
        if (Version.TryParse(imgv, out var ucv))
        {
          special[ucv] = f;
        }
      }

      // with special, find maximum value
      Feature feature = null;

      if (special.Count > 0)
      {
        // Version compares numerically per component, so "1.10" ranks above "1.9"; a string sort
        // would reverse them.
        feature = special.OrderByDescending(v => v.Key).First().Value;
      }

      // test - if not found, exit
      if (feature is null)
      {
        return null;
      }

      // otherwise, use the parser helper
      return ParseFeatureWithCache(feature, ParseDeviceImages);
    }

    /// <summary>
    /// Latest image for a model across all device versions. The candidate key is (device version,
    /// image version), but only the image version orders them, so two entries with equal image
    /// versions and different device versions tie and either may win. A missing or unparsable
    /// device version becomes null in the key and does not drop the feature.
    /// </summary>
    public DeviceImageFeature GetLatestDeviceImage(string modelName)
    {
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DeviceImagePackageType, true);
      key.Add(DeviceModelKey, modelName, true);

      // now, find the correct instance of feature then downselect
      var features = Packages.GetLatestUniqueFeaturesByIdentifier(PackageVersion, DeviceImagesFeature, key)
         .Where(f => f.PackageIdentifier.HasUniqueKey(ImageVersionKey));

      // also downselect once more by image version
      var special = new Dictionary<(uint?, Version), Feature>();
      foreach (var f in features)
      {
        var imgv = f.PackageIdentifier[ImageVersionKey, true]?.FirstOrDefault();
        if (Version.TryParse(imgv, out var ucv))
        {
          uint? dv = null;
          var devicev = f.PackageIdentifier[DeviceVersionKey, true]?.FirstOrDefault();
          if (uint.TryParse(devicev, out var devicevu))
          {
            dv = devicevu;
          }
          special[(dv, ucv)] = f;
        }
      }

      // with special, find maximum value
      Feature feature = null;

      if (special.Count > 0)
      {
        // Ordering uses Item2 only; the device version in Item1 just keeps entries with equal
        // image versions but different device versions from overwriting each other in the
        // dictionary.
        var kv = special.OrderByDescending(v => v.Key.Item2).First();
        feature = kv.Value;
      }

      // test - if not found, exit
      if (feature is null)
      {
        return null;
      }

      return ParseFeatureWithCache(feature, ParseDeviceImages);


    }

    /// <inheritdoc cref="IControlDataCache.GetLatestRadioImage(RadioIdentifier)"/>
    public DeviceImageFeature GetLatestRadioImage(RadioIdentifier identifier)
    {
      // Radio images are keyed by radio type name and coprocessor version; only the image version
      // chooses among the matches.
      var radiotype = identifier.Type.ToIdentifierName();
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, RadioImagePackageType, true);
      key.Add(RadioTypeKey, radiotype, true);
      key.Add(RadioCoprocessorKey, identifier.Version.ToString(), true);

      // now, find the correct instance of feature then downselect
      var features = Packages.GetLatestUniqueFeaturesByIdentifier(PackageVersion, RadioImagesFeature, key)
         .Where(f => f.PackageIdentifier.HasUniqueKey(ImageVersionKey));

      // also downselect once more by image version
      var special = new Dictionary<Version, Feature>();
      foreach (var f in features)
      {
        var imgv = f.PackageIdentifier[ImageVersionKey, true]?.FirstOrDefault();
        if (Version.TryParse(imgv, out var ucv))
        {
          special[ucv] = f;
        }
      }

      // with special, find maximum value
      Feature feature = null;

      if (special.Count > 0)
      {
        feature = special.OrderByDescending(v => v.Key).First().Value;
      }

      // test - if not found, exit
      if (feature is null)
      {
        return null;
      }

      // otherwise, use the parser helper
      return ParseFeatureWithCache(feature, ParseDeviceImages);
    }

    /// <inheritdoc cref="IControlDataCache.GetInterfaceRelatedImages(InterfaceIdentifier)"/>
    public IEnumerable<DeviceImageFeature> GetInterfaceRelatedImages(InterfaceIdentifier identifier)
    {
      var key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, InterfaceImagePackageType, true);
      key.Add(InterfaceNameKey, identifier.Name, true);
      key.Add(InterfaceRevisionKey, identifier.Revision.ToString(), true);

      // Groups by model so one newest image per model is returned. Features that lack a model or
      // image-version key are dropped before grouping, which keeps First() from throwing.
      var features = Packages.GetLatestUniqueFeaturesByIdentifier(PackageVersion, InterfaceImagesFeature, key)
          .Where(f => f.PackageIdentifier.HasUniqueKey(ImageVersionKey) && f.PackageIdentifier.HasUniqueKey(DeviceModelKey))
          .GroupBy(f => f.PackageIdentifier[DeviceModelKey, true].First())
          .Select(g => new { Model = g.Key, Features = g });

      var dis = new List<DeviceImageFeature>();

      foreach (var pair in features)
      {
        // Also downselect once more by image version
        var special = new Dictionary<Version, Feature>();
        foreach (var f in pair.Features)
        {
          var imgv = f.PackageIdentifier[ImageVersionKey, true]?.FirstOrDefault();
          if (Version.TryParse(imgv, out var ucv))
          {
            special[ucv] = f;
          }
        }

        // with special, find maximum value
        Feature feature = null;

        if (special.Count > 0)
        {
          feature = special.OrderByDescending(v => v.Key).First().Value;
        }

        // now, if found, add to the list
        if (feature != null)
        {
          dis.Add(ParseFeatureWithCache(feature, ParseDeviceImages));
        }
      }

      // ok, return list (possibly empty)
      return dis;
    }

    /// <summary>
    /// Return the display language data associated with a specific language
    /// </summary>
    /// <param name="language">Language number to get data for</param>
    /// <returns>Empty string if language not supported, otherwise the data</returns>
    public string GetDisplayLanguageData(int language)
    {
      // Callers get an empty string, never null, when the language or the package is absent.
      var value = "";

      // build a unique identifier
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DisplayLanguagePackageType, true);

      // now, find the correct instance of feature
      var feature = Packages.GetLatestFeatureByIdentifier(PackageVersion, DisplayLanguageFeature, key);

      // test - if the feature and the language entry exist, read it
      if (feature?.Contents[language.ToString()] is ReadableFileEntry fe)
      {
        using (var fp = new StreamReader(fe.OpenFile()))
        {
          value = fp.ReadToEnd();
        }
      }
      else
      {
        Log.LogInformation("Did not find display language data for {language} (package: {package})",
          language,
          feature != null ? System.IO.Path.GetFileName(feature.Package.Reader.Path) : "(none)");
      }

      return value;
    }

    /// <summary>
    /// Retrieve a class structure.  May return null if there was no structure installed
    /// </summary>
    /// <param name="deviceFamily">Device family to search for</param>
    /// <param name="deviceVersion">Version to search for</param>
    /// <returns>Data, or null on error</returns>
    public Classes.Classes GetClassData(uint deviceFamily, uint deviceVersion)
    {
      UniqueIdentifier key = new UniqueIdentifier();
      key.Add(PackageDomainKey, ControlDomain, true);
      key.Add(PackageTypeKey, DeviceCommonPackageType, true);
      key.Add(DeviceVersionKey, deviceVersion.ToString(), true);
      key.Add(DeviceFamilyKey, deviceFamily.ToString(), true);

      // Find the feature
      var feature = Packages.GetLatestFeatureByIdentifier(PackageVersion, "classcache", key);
      if (feature is null)
      {
        return null;
      }

      var dcd = ParseFeatureWithCache(feature, ParseDeviceClassData);
      // The parse either succeeds or throws, so dcd is never null here; ClassData could still be
      // null if the feature set it that way.
      return dcd.ClassData;
    }

    /// <summary>
    /// Parser method for parsing DeviceClassDataFeature instances
    /// </summary>
    /// <param name="feature">Feature to parse</param>
    /// <returns>Parsed feature</returns>
    private DeviceClassDataFeature ParseDeviceClassData(Feature feature)
    {
      return new DeviceClassDataFeature(feature, FeatureLog);
    }

    /// <summary>
    /// Test property - number of cache hits
    /// </summary>
    internal int CacheHits => _CacheHits;

    /// <summary>
    /// Parser method for parsing DeviceInfoFeature instances
    /// </summary>
    /// <param name="feature">Feature to parse</param>
    /// <returns>Parsed feature</returns>
    private DeviceInfoFeature ParseDeviceInfo(Feature feature)
    {
      var toreturn = new DeviceInfoFeature(feature, FeatureLog);
      Log.LogDebug("Loaded new Info Feature for {modelName} from package {Package}", toreturn.ModelName, toreturn.PackageID);
      return toreturn;
    }

    /// <summary>
    /// Parser method for parsing DeviceImageFeature
    /// </summary>
    /// <param name="feature">Feature to parse</param>
    /// <returns>Parsed feature</returns>
    private DeviceImageFeature ParseDeviceImages(Feature feature)
    {
      var toreturn = new DeviceImageFeature(feature, FeatureLog);
      if (toreturn.Interface == null)
      {
        Log.LogDebug("Loaded new Image Feature for {Device}:{DeviceVersion} from package {Package}",
          toreturn.ModelName, toreturn.DeviceVersion, toreturn.PackageID);
      }
      else
      {
        Log.LogDebug("Loaded new Interface Image Feature for {Interface}:{Model} from package {Package}",
          toreturn.Interface, toreturn.ModelName, toreturn.PackageID);
      }
      return toreturn;
    }

    /// <summary>
    /// Private parser that handles caching features already parsed
    /// </summary>
    /// <typeparam name="T">Type of device parsed</typeparam>
    /// <param name="feature">Device feature parsed</param>
    /// <param name="parser">Device feature parser (allocator)</param>
    /// <returns>T from the parser, cached if necessary</returns>
    private T ParseFeatureWithCache<T>(Feature feature, Func<Feature, T> parser) where T : DeviceFeature
    {
      // The key is (package id, feature id). The same pair can reappear with a different Feature
      // object once packages are reloaded, so a hit is only reused when its Source is that same
      // instance.
      var key = GetCacheKey(feature);
      T toreturn = null;

      // first, see if in cache
      if (Cache.TryGetValue(key, out DeviceFeature cached))
      {
        // yes - however, is this the device feature data we need, or is this stale?
        toreturn = cached as T;
        // This also rejects an entry of a different parsed type stored under the same key; the
        // cast gives null and the entry is re-parsed.
        if (toreturn?.Source == feature)
        {
          // fresh, use as needed
          ++_CacheHits;
        }
        else
        {
          // stale, force a reload
          toreturn = null;
        }
      }

      // Fall thru here to load a fresh or expired feature
      if (toreturn is null)
      {
        // Falls back to the feature's text when the package reader has no path, so the trace line
        // always has a label.
        var pname = feature.Package.Reader.Path != null ? Path.GetFileName(feature.Package.Reader.Path) : feature.ToString();
        Log.LogTrace("Caching feature, {featureId}", pname);

        // First, re-parse the device feature class
        toreturn = parser(feature);

        // now, cache it
        Cache[key] = toreturn;
      }

      // done, return it (or null)
      return toreturn;
    }

    /// <summary>
    /// Get the cache key for a package, feature tuple
    /// </summary>
    /// <param name="feature">Feature to find the cache key for</param>
    /// <returns>Cache key, may be the same as another feature (if the same package and the same feature)</returns>
    private (UniqueIdentifier, UniqueIdentifier) GetCacheKey(Feature feature)
    {
      return (feature.PackageIdentifier, feature.FeatureIdentifier);
    }
  }
}
