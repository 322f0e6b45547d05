/*
 * A view that displays a list of exception messages.
 */
namespace JALBERIO.Setup.Stick.UI
{
    public interface IExceptionView : IView
    {
        void SetMessages(string[] exceptionMessages);
    }
}
