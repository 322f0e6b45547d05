/*
 * Keeps a static handler table for each type argument T, keyed by event name. Adding combines
 * delegates under a lock. Raising reads the combined delegate under the lock, then invokes it
 * outside the lock.
 */
namespace Evvedor.Ui.Events
{
    using System.Collections.Generic;

    /// <summary>
    /// Named events: handlers added under a name run when that name is raised.
    /// </summary>
    public static class SwmEventPublisher<T>
    {
        private static readonly Dictionary<string, SwmEventHandler<T>> Events = new Dictionary<string, SwmEventHandler<T>>();

        public static void AddEvent(string eventName, SwmEventHandler<T> handler)
        {
            lock (Events)
            {
                Events.TryGetValue(eventName, out SwmEventHandler<T> handlers);
                // For a new name, handlers is null, and null plus the handler yields just that
                // handler.
                Events[eventName] = handlers + handler;
            }
        }

        public static void RaiseEvent(string eventName, object sender, SwmEventArgs<T> args)
        {
            SwmEventHandler<T> handlers;
            lock (Events)
            {
                Events.TryGetValue(eventName, out handlers);
            }
            // Raising a name that has no handlers does nothing.
            handlers?.Invoke(sender, args);
        }
    }
}
