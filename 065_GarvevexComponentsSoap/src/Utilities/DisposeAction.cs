using System;

namespace Garvevex.Components.Soap.Utilities
{
    /// <summary>
    /// This class allows an action to runned when an object is disposed.
    /// This is most commonly used when a using statement is needed
    /// without actually creating a new object.
    /// </summary>
    public class DisposeAction : IDisposable
    {
        readonly Action _action;

        public DisposeAction(Action action)
        {
            _action = action;
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            // Runs again on every Dispose call, and a null action fails here rather than at
            // construction.
            _action.Invoke();
        }
    }
}
