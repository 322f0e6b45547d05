/*
 * Runs one delayed callback on a one-shot System.Threading.Timer and then reports its id through a
 * completion callback, which the Scheduler uses to drop the activity from its table. Schedule
 * starts the timer. When it fires, the timer is disposed, the user callback runs with the stored
 * state, and the completion callback runs last, even if the user callback throws.
 */
using System;
using System.Threading;

namespace SolreTra.Garvevex.Threading
{
    /// <summary>
    /// Holds data that wraps an activity delayed using a <see cref="System.Threading.Timer"/>.
    /// </summary>
    internal class ScheduledActivity : IDisposable
    {
        /// <summary>
        /// A period of -1 ms disables periodic signaling, so the timer fires only once.
        /// </summary>
        private static readonly TimeSpan Infinite = TimeSpan.FromMilliseconds(-1);

        private readonly SchedulerCallback activityToComplete;
        private readonly object activityState;
        private Timer timer;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="activityToComplete">Callback to be called after the timer elapses.</param>
        /// <param name="activityState">State data to be sent to the callback.</param>
        public ScheduledActivity(SchedulerCallback activityToComplete, object activityState)
        {
            this.activityToComplete = activityToComplete;
            this.activityState = activityState;
        }

        public void Schedule(TimeSpan timeSpan, TimerCallback callback, int activityId)
        {
            // The state object carries the completion callback and the id to the timer thread,
            // where Callback unpacks them.
            timer = new Timer(Callback, new ActivityCompletedState(callback, activityId), timeSpan, Infinite);
        }

        private void Callback(object cleanUpStateObject)
        {
            // The timer is released before the user callback runs, and the finally block below
            // reports completion whatever that callback does.
            Dispose();
            try
            {
                activityToComplete(activityState);
            }
            finally
            {
                ((ActivityCompletedState)cleanUpStateObject).Cleanup();
            }
        }

        public void Dispose()
        {
            // The timer is null until Schedule is called, so calling Dispose before that does
            // nothing.
            if (timer != null)
            {
                timer.Dispose();
            }
        }

        private sealed class ActivityCompletedState
        {
            public ActivityCompletedState(TimerCallback activityCompletedCallback, int activityId)
            {
                ActivityCompletedCallback = activityCompletedCallback;
                ActivityId = activityId;
            }

            private TimerCallback ActivityCompletedCallback { get; set; }

            private int ActivityId { get; set; }

            public void Cleanup()
            {
                //Removes activity from the Scheduler's collection
                ActivityCompletedCallback(ActivityId);
            }
        } 
    }
}
