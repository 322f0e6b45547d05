namespace Evvedor.Ui.Events
{
    using System;

    /// <summary>
    /// Event arguments typed by T, constructed with the name of the event.
    /// </summary>
    public class SwmEventArgs<T> : EventArgs
    {
        public SwmEventArgs(string eventName)
        {
        }
    }
}
