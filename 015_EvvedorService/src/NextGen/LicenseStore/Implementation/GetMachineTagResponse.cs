/*
 * Pairs the machine tag with a long UTC stamp, as returned by GetMachineTag.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class GetMachineTagResponse
{
    public string MachineTag { get; set; }

    public long UtcStamp { get; set; }
}
