/*
 * The client types a strategy is chosen for: Silent, Passive or Full.
 */
namespace JALBERIO.Setup.Stick
{
    public enum ClientType
    {
        Silent,
        Passive,
        Full
    }
}
