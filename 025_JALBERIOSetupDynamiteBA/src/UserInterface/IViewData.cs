namespace JALBERIO.Setup.DynamiteBA.UserInterface
{
    /// <summary>
    /// The data of one view of a tab; the tab view picks the view by the exact type.
    /// </summary>
    public interface IViewData
    {
    }
}
