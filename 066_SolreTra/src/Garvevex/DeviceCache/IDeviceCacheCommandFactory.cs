/*
 * Builds a boolean-result command that checks a device rename request.
 */
using SolreTra.Garvevex.Database;

namespace SolreTra.Garvevex.DeviceCache
{
    public interface IDeviceCacheCommandFactory
    {
        ICommand<bool> CreateDeviceRenameCheckCommand(DeviceRenameRequest deviceRenameRequest);
    }
}
