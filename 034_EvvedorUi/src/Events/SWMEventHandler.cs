/*
 * A sender plus SwmEventArgs of T, so a single delegate type fits events for any T.
 */
namespace Evvedor.Ui.Events
{
    public delegate void SwmEventHandler<T>(object sender, SwmEventArgs<T> args);
}
