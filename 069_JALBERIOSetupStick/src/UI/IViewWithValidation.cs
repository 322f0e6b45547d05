namespace JALBERIO.Setup.Stick.UI
{
    /// <summary>
    /// Interface for views managed by a view walk
    /// </summary>
    public interface IViewWithValidation : IView
    {
        /// <summary>
        /// IsValid decides whether the walk may move on, and SetValidationMessage shows the reason
        /// to the user.
        /// </summary>
        bool IsValid();

        void SetValidationMessage(string message);
    }
}
