namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// What the bootstrapper data customizes: launch conditions, prerequisites and the user interface.
    /// </summary>
    public interface ICustomizations
    {
    }
}
