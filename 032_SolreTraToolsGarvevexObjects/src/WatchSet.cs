using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Exceptions;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Tracks release callbacks by property handler so that watching can be stopped for one
    /// handler, or for all of them by Reset or Dispose.
    /// </summary>
    public class WatchSet : IDisposable
    {
        private List<Action> ReleaseCallbacks
        {
            get;
            set;
        }
        private Dictionary<PropertyHandler, List<Action>> PropertyHandlers
        {
            get;
            set;
        }

        public WatchSet()
        {
            ReleaseCallbacks = new List<Action>();
            PropertyHandlers = new Dictionary<PropertyHandler, List<Action>>();
        }

        /// <summary>
        /// One handler may hold several callbacks. Each callback is also kept in the flat list that
        /// Reset runs.
        /// </summary>
        internal void Add(PropertyHandler handler, Action releaseCallback)
        {
            ReleaseCallbacks.Add(releaseCallback);

            if (!PropertyHandlers.ContainsKey(handler))
                PropertyHandlers[handler] = new List<Action>();
            PropertyHandlers[handler].Add(releaseCallback);
        }
        /// <summary>
        /// Stop watching for changes to a property, and remove the associated action to do when a value is updated.
        /// </summary>
        /// <param name="handler">The handler for which to stop watching.</param>
        /// <exception cref="ArgumentValueException{T}">Cannot unwatch the given handler.  It is not being watched in the first place.</exception>
        public void Unwatch(PropertyHandlers.PropertyHandler handler)
        {
            if (!PropertyHandlers.ContainsKey(handler))
                throw new ArgumentValueException<PropertyHandler>(nameof(handler), handler, "Not watching the given property handler, therefore cannot unwatch it.");

            // Each callback leaves the flat list before it runs, so a later Reset will not call it
            // a second time.
            PropertyHandlers[handler].ForEach(releaseCallback =>
            {
                ReleaseCallbacks.Remove(releaseCallback);
                releaseCallback();
            });
            // The handler's entry leaves the dictionary here, so a second Unwatch of the
            // same handler fails the check and throws.
            PropertyHandlers.Remove(handler);
            handler.RemoveWatchSet(this);
        }
        /// <summary>
        /// Stop watching for changes to a property, and remove the associated action to do when a value is updated.
        /// </summary>
        /// <param name="handler">The handler for which to stop watching.</param>
        /// <returns>True if Unwatch was successful, false if the handler is not being listened to by this watchset.</returns>
        public bool TryUnwatch(PropertyHandlers.PropertyHandler handler)
        {
            if (!PropertyHandlers.ContainsKey(handler))
                return false;

            PropertyHandlers[handler].ForEach(releaseCallback =>
            {
                ReleaseCallbacks.Remove(releaseCallback);
                releaseCallback();
            });
            PropertyHandlers.Remove(handler);
            handler.RemoveWatchSet(this);
            return true;
        }
        /// <summary>
        /// Runs every remaining callback, then clears both collections. Clearing comes after the
        /// run, so a callback that throws leaves the set unchanged.
        /// </summary>
        public void Reset()
        {
            ReleaseCallbacks.ForEach(c => c());
            PropertyHandlers.Clear();
            ReleaseCallbacks.Clear();
        }
        public void Dispose()
        {
            Reset();
        }
    }
}
