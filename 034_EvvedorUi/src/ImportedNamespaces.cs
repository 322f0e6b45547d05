// Namespaces that files of this part import (a using line each) while nothing of them is used.
// A using line needs its namespace to exist, so each holds one empty type.
namespace Evvedor.Ui.CommandBase
{
    internal static class NamespaceMarker { }
}

namespace Evvedor.Ui.Common.Instances
{
    internal static class NamespaceMarker { }
}

namespace Evvedor.Ui.Logging
{
    internal static class NamespaceMarker { }
}

namespace Evvedor.Ui.Helper
{
    internal static class NamespaceMarker { }
}

namespace Evvedor.Ui.ViewModel.Localization
{
    internal static class NamespaceMarker { }
}

namespace Evvedor.Ui.ExternalInterface.MLDA.Model
{
    internal static class NamespaceMarker { }
}

namespace OfflineLicensingParse
{
    internal static class NamespaceMarker { }
}
