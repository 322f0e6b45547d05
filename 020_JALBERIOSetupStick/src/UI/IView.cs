namespace JALBERIO.Setup.Stick.UI
{
    /// <summary>
    /// A page that a view container shows.
    /// </summary>
    public interface IView
    {
    }

    /// <summary>
    /// A page shown while the engine works, between the pages the user fills in.
    /// </summary>
    public interface ITransitionView
    {
    }
}
