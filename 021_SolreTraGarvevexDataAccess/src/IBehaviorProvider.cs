using System.IO;

namespace SolreTra.GarvevexIII.Objects
{
    /// <summary>What the object layer asks of its host: class caches and class ids of references.</summary>
    public interface IBehaviorProvider
    {
        Stream GetClassCache(int deviceFamily, int deviceVersion, Garvevex.DataAccess.ExtendedVersion standardVersion);

        void GetCurrentClassCacheVersions(out int deviceFamily, out int deviceVersion, out Garvevex.DataAccess.ExtendedVersion standardVersion);

        int? GetGarvevexClassId(string itemReference);
    }
}
