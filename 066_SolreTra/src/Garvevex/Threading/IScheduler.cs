using System;

namespace SolreTra.Garvevex.Threading
{
    /// <summary>
    /// Represents a delegate for scheduler callbacks.
    /// The caller's state info is passed back in <c>state</c>,
    /// if supplied; otherwise, this value will be <c>null</c>.
    /// </summary>
    /// <param name="state">Info from the ISchedule.</param>
    public delegate void SchedulerCallback(object state);

    /// <summary>
    /// Interface for schedulers that use callbacks.
    /// </summary>
    public interface IScheduler : IDisposable
    {
        /// <summary>
        /// Schedules an asynchronous action to occur after the specified duration time.
        /// </summary>
        /// <param name="timeSpan">Duration until action is ran</param>
        /// <param name="callback">Action to perform</param>
        void Schedule(TimeSpan timeSpan, SchedulerCallback callback);

        /// <summary>
        /// Schedules an asynchronous action to occur after the specified duration time, while passing
        /// state to the callback
        /// </summary>
        /// <param name="timeSpan">Duration until action is ran</param>
        /// <param name="callback">Action to perform</param>
        /// <param name="state">Object used to pass state</param>
        void Schedule(TimeSpan timeSpan, SchedulerCallback callback, object state);
    }
}
