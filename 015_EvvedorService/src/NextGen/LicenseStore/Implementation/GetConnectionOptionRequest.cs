/*
 * Request object whose only content is an IsCurrent flag.
 */
namespace Evvedor.Service.NextGen.LicenseStore.Implementation;

public class GetConnectionOptionRequest
{
    public bool IsCurrent { get; set; }
}
