/*
 * Names one feature by name and version; both must be set when the object is created.
 */
namespace Evvedor.Service.NextGen.RmsLicenseManager.Models;

public class Feature
{
    public required string Name { get; set; }

    public required string Version { get; set; }
}
