/*
 * Limits the rate of writes to a wrapped log. A queue of timestamps for recent passed writes acts
 * as a sliding window: a write goes through only while fewer timestamps than the limit remain
 * inside it and the wrapped log enables the level. Timestamps come from an ITime that can be
 * injected, so the window can be driven by a controlled clock.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.Logging
{
    /// <summary>
    /// Provides logging at a specified rate; writes past the rate peroid are disabled (not logged).
    /// For example, the default log metric is 2 logs per hour. If 2 messages are logged, the third 
    /// logging attempt within the same time span will be disabled.
    /// </summary>
    public sealed class MeteredLog : BaseLog
    {
        private const int DefaultMaxMessagesPerTimeSpan = 2;
        private static readonly TimeSpan DefaultTimeSpan = TimeSpan.FromHours(1);

        private readonly ILog baseLog;
        private readonly ITime timeService;

        private readonly TimeSpan timeSpan;
        private readonly int maxMessagesPerTimeSpan;
        /// <summary>
        /// Holds one timestamp per message passed to the wrapped log, oldest at the front; its
        /// count is what gets compared with the limit.
        /// </summary>
        private readonly Queue<DateTime> timeStamps;

        public MeteredLog(ILog baseLog, TimeSpan timeSpan, int maxMessagesPerTimeSpan, ITime timeService)
        {
            if (baseLog == null)
            {
                throw new ArgumentNullException("baseLog");
            }

            // Only positive limits are accepted.
            if (maxMessagesPerTimeSpan <= 0)
            {
                throw new ArgumentOutOfRangeException("maxMessagesPerTimeSpan", "must be non-negative");
            }

            if (timeService == null)
            {
                throw new ArgumentNullException("timeService");
            }

            this.baseLog = baseLog;        
            this.timeSpan = timeSpan;
            this.maxMessagesPerTimeSpan = maxMessagesPerTimeSpan;
            timeStamps = new Queue<DateTime>(maxMessagesPerTimeSpan);
            this.timeService = timeService;
        }

        public MeteredLog(ILog baseLog, TimeSpan timeSpan, int maxMessagesPerTimeSpan)
            : this(baseLog, timeSpan, maxMessagesPerTimeSpan, new Time())
        {
        }

        public MeteredLog(ILog baseLog)
            : this(baseLog, DefaultTimeSpan, DefaultMaxMessagesPerTimeSpan)
        {
        }
        public override void Write(Level level, string message)
        {
            lock (timeStamps)
            {
                // The check and the enqueue happen under one lock, so two threads cannot both see
                // room for the last slot and both write. Monitor locks are re-entrant, so
                // IsEnabled can take the same lock again from inside.
                if (!IsEnabled(level))
                {
                    return;
                }

                baseLog.Write(level, message);
                // The time is recorded only after a write goes through, so rejected messages leave
                // no timestamp and do not use up the limit.
                timeStamps.Enqueue(timeService.Now);
            }
        }

        public override bool IsEnabled(Level level)
        {
            // The rate check runs first and expires an old timestamp as it does, before the
            // wrapped log is asked.
            return IsEnabled() && baseLog.IsEnabled(level);
        }

        private bool IsEnabled()
        {
            lock (timeStamps)
            {
                ExpireOldTimeStamps();

                return timeStamps.Count < maxMessagesPerTimeSpan;
            }
        }

        private bool IsExpired(DateTime timeStamp)
        {
            // Uses strictly greater, so a timestamp exactly timeSpan old still counts. With a
            // one-hour span, a write at 10:00 stops counting only after 11:00.
            return timeService.Now - timeStamp > timeSpan;
        }

        /// <summary>
        /// Removes at most the single oldest timestamp per call. Example with limit 2 and writes at
        /// 10:00 and 10:10: at 10:30 the count is 2, so a third write is refused. At 11:05 the
        /// 10:00 entry is dropped, the count becomes 1, and the write is allowed.
        /// </summary>
        private void ExpireOldTimeStamps()
        {
            if (timeStamps.Count == 0)
            {
                return;
            }

            var oldest = timeStamps.Peek();
            if (IsExpired(oldest))
            {
                timeStamps.Dequeue();
            }
        }
    }
}
