/*
 * Event argument types with no payload. They only signal a refresh of licences, machine tags or
 * product updates.
 */
namespace Evvedor.Ui.Events
{
    using System;

    public class RefreshLicenseEventArgs : EventArgs
    {
    }

    public class RefreshMachineTagEventArgs : EventArgs
    {
    }
}

namespace Evvedor.Ui.EventManager
{
    using System;

    public class RefreshProductUpdateEventArgs : EventArgs
    {
    }
}
