using System;
using System.Collections.Generic;
using System.Threading;

namespace SolreTra.Garvevex.Threading
{
    /// <summary>
    /// Class that provides delayed callbacks
    /// </summary>
    public class Scheduler : IScheduler, IDisposable
    {
        /// <summary>
        /// Holding each activity here keeps its timer referenced until it fires or the scheduler is
        /// disposed.
        /// </summary>
        private readonly IDictionary<int, ScheduledActivity> activities;
        private readonly object locker;
        private readonly IdGenerator idGenerator;

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public Scheduler()
        {
            locker = new object();
            idGenerator = new IdGenerator();
            activities = new Dictionary<int, ScheduledActivity>();
        }

        /// <summary>
        /// Initialize a new callback that will be executed with the given time.
        /// </summary>
        /// <param name="timeSpan">Time</param>
        /// <param name="callback">Callback that provides the message after the time span has elapsed.</param>
        public void Schedule(TimeSpan timeSpan, SchedulerCallback callback)
        {
            Schedule(timeSpan, callback, null);
        }

        /// <summary>
        /// Initialize a new callback that will be executed with the given time.
        /// </summary>
        /// <param name="timeSpan">Time</param>
        /// <param name="callback">Callback that provides the message after the time span has elapsed.</param>
        /// <param name="state">Data to send in the callback.</param>
        public void Schedule(TimeSpan timeSpan, SchedulerCallback callback, object state)
        {
            // A zero span is allowed and fires at once on a timer thread.
            if (timeSpan < TimeSpan.Zero)
            {
                throw new ArgumentOutOfRangeException("timeSpan", "Expected a positive time span.");
            }

            // The add and the timer start share the lock. With a zero delay the completion removal
            // waits on the lock, so it always runs after the add.
            lock (locker)
            {
                // Ids start at 1. After int.MaxValue calls they wrap to int.MinValue.
                var id = idGenerator.GetNext();
                var scheduledActivity = new ScheduledActivity(callback, state);
                activities[id] = scheduledActivity;
                scheduledActivity.Schedule(timeSpan, ActivityCompleted, id);
            }
        }

        /// <summary>
        /// Runs on a timer thread with the boxed id passed to Schedule.
        /// </summary>
        private void ActivityCompleted(object idObj)
        {
            var id = (int)idObj;

            lock (locker)
            {
                activities.Remove(id);
            }
        }

        /// <summary>
        /// Dispose the Scheduler.
        /// </summary>
        public void Dispose()
        {
            // Pending activities are cancelled without running. An activity already running still
            // finishes, and its removal then finds nothing.
            lock (locker)
            {
                foreach (var p in activities.Values)
                {
                    p.Dispose();
                }
                activities.Clear();
            }
        }
        
        private sealed class IdGenerator
        {
            private int id;

            public int GetNext()
            {
                return Interlocked.Increment(ref id);
            }
        }
    }
}
