/*
 * Three implicit values from zero; an unset value reads as Offline.
 */
namespace Evvedor.Service.Constants;

public enum LicensingMethods
{
    Offline,
    Online,
    StartGrace
}
