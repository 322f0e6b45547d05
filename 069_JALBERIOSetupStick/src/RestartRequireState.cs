/*
 * Restart outcome after setup; NoRestart is an alias of None.
 */
namespace JALBERIO.Setup.Stick
{
    public enum RestartRequireState
    {
        None,
        NoRestart = None,
        RestartRequired,
        RestartInitiated
    }
}
