/*
 * Plain data class for one connection option: display name, Guid, current flag and portal URL.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class ConnectionOption
{
    public string DisplayName { get; set; }

    public string Guid { get; set; }

    public bool IsCurrent { get; set; }

    public string LicPortalUrl { get; set; }
}
