// 052's two job-scheduling handlers import these three namespaces and take nothing from them; a
// namespace reaches another assembly only with a type in it.
namespace SolreTra.Tools.Garvevex.DataTypes.Defaults
{
    internal static class NamespaceMarker { }
}

namespace SolreTra.Tools.Garvevex.DataTypes.Extensions
{
    internal static class NamespaceMarker { }
}

namespace SolreTra.Tools.Garvevex.DataTypes.Serializer
{
    internal static class NamespaceMarker { }
}
