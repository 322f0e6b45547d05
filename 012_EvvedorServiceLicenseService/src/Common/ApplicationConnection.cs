namespace Evvedor.Service.LicenseService.Common
{
    /// <summary>
    /// API, Machine related information.
    /// </summary>
    public class ApplicationConnection
    {
    }
}
