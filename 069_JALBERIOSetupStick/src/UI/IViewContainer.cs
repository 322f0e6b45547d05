/*
 * Hosts views through SetView, carrying an ID and a lock flag, with Load and Abort.
 */
namespace JALBERIO.Setup.Stick.UI
{
    public interface IViewContainer
    {
        string ID { get; set; }
        bool IsLocked { get; set; }

        void Load();
        void SetView(IView view);

        void Abort();
    }
}
