/*
 * A strategy is loaded with optional command-line args, then executed for a launch action or
 * cancelled; SequenceType lists the possible sequences.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick
{
    public enum SequenceType
    {
        Standard,
        Upgrade,
        Downgrade,
        Help,
        Present,
        Resume
    }

    public interface IStrategy
    {
        void Load(string[] args = null);
        void Execute(LaunchAction action);
        void Cancel();
    }
}
