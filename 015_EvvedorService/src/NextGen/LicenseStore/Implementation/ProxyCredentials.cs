/*
 * Holds a user name and a password as raw bytes.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class ProxyCredentials
{
    public string UserName { get; set; }

    public byte[] Password { get; set; }
}
