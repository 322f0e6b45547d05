using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Packaging.Bundles;
using Microsoft.Extensions.Logging;
using System.IO;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
  /// <summary>
  /// Parsed version of a device class data feature enum
  /// </summary>
  public class DeviceClassDataFeature : DeviceFeature
  {
    /// <summary>
    /// Returns the <see cref="Classes.Classes"/> structure that was cached.
    /// </summary>
    public Classes.Classes ClassData { get; set; }

    /// <inheritdoc cref="DeviceFeature(Feature, ILogger)"/>
    internal DeviceClassDataFeature(Feature feature, ILogger log) : base(feature, log)
    {
      // Now, load the data file
      var cache = feature.Contents["classCache.xml"] as ReadableFileEntry;
      // A package that declares the feature but is missing the file, or holds a non-file entry
      // under that name, makes construction throw. Nothing is cached for it, and the exception
      // reaches the caller of GetClassData.
      if (cache is null)
      {
        throw new InvalidDataException("Invalid data for class-data feature");
      }

      // Load the data
      using (var fp = cache.OpenFile())
      {
        // The stream is closed once the constructor returns, so the Classes structure must be
        // fully read during construction.
        ClassData = new Classes.Classes(fp);
      }

      log.LogDebug("Loaded new class-data for {PackageIdentifier}", PackageID);
    }
  }
}
