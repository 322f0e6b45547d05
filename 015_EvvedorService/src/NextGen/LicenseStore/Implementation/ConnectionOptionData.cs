/*
 * Stored form of a connection option: opaque bytes, a Guid and a current flag.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class ConnectionOptionData
{
    public byte[] ConnectionData { get; set; }

    public string Guid { get; set; }

    public bool IsCurrent { get; set; }
}
