// Six files of this part import Constants.Common, and 005 imports Constants.Logic, .Packaging and
// .DefinableTypes; none of them takes anything from these namespaces. A namespace reaches another
// assembly only with a type in it.
namespace SolreTra.Tools.Garvevex.Constants.Common
{
}

namespace SolreTra.Tools.Garvevex.Constants.Logic
{
    internal static class NamespaceMarker { }
}

namespace SolreTra.Tools.Garvevex.Constants.Packaging
{
    internal static class NamespaceMarker { }
}

namespace SolreTra.Tools.Garvevex.Constants.DefinableTypes
{
    internal static class NamespaceMarker { }
}
