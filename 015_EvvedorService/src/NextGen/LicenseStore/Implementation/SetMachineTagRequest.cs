/*
 * Machine tag to store, together with the proxy credentials it inherits.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class SetMachineTagRequest : ProxyCredentials
{
    public string MachineTag { get; set; }
}
