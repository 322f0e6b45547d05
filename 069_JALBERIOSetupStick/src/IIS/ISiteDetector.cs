/*
 * Returns the detected sites as an array of strings.
 */
namespace JALBERIO.Setup.Stick.IIS
{
    public interface ISiteDetector
    {
        string[] DetermineSites();
    }
}
