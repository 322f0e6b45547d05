using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Utils {
    /// <summary>
    /// A facility for executing a delegate when the class instance is disposed.
    /// </summary>
    public class DisposeAction : IDisposable {
        private readonly Action _action;

        /// <summary>
        /// Initializes a new instance of the class.
        /// </summary>
        /// <param name="action">The <see cref="Action"/> to execute when this object is disposed.</param>
        public DisposeAction(Action action) {
            // A null action is accepted here and fails only when Dispose is called.
            _action = action;
        }

        /// <summary>
        /// Executes the delegate.
        /// </summary>
        public void Dispose() {
            // Runs the action again on every Dispose call.
            _action.Invoke();
        }
    }
}
