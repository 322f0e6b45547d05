/*
 * Holds the advanced install options: a standalone flag and a Windows-only flag, each stored as an
 * int, plus a password. The two enums below give the named 0/1 values those ints take.
 */
namespace JALBERIO.Setup.Stick.Models
{
    public class AdvancedFeaturesModel
    {
        public int InstallFeaturesStandalone { get; set; }

        public string Password { get; set; }

        public int InstallWindowsOnly { get; set; }

        public AdvancedFeaturesModel(int installStandalone, string password, int installWindowsOnly)
        {
            InstallFeaturesStandalone = installStandalone;
            Password = password;
            InstallWindowsOnly = installWindowsOnly;
        }
    }

    /// <summary>
    /// Values of AdvancedFeaturesModel.InstallFeaturesStandalone.
    /// </summary>
    public enum state
    {
        No = 0,
        Yes = 1
    }

    /// <summary>
    /// Values of AdvancedFeaturesModel.InstallWindowsOnly.
    /// </summary>
    public enum installState
    {
        None = 0,
        Windows = 1
    }
}
