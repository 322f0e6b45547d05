/*
 * Keeps the most recent log entries in a bounded queue, each stamped from a clock that can be
 * injected. It exposes them as an array, a count or an enumeration. Every access to the queue
 * locks on the queue itself, so writers and readers on different threads see a consistent set of
 * entries.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace SolreTra.Garvevex.Logging
{
    public sealed class MemoryLog : BaseLog, IEnumerable<MemoryLog.Entry>
    {
        private readonly ITime time;
        private readonly Queue<Entry> entries;

        /// <summary>
        /// Upper bound on the number of stored entries; when the count reaches it, Write drops the
        /// oldest entry before adding a new one.
        /// </summary>
        private readonly int maxCapacity;

        public MemoryLog(int maxCapacity, Level level)
            : this(maxCapacity, level, new Time())
        {
        }

        public MemoryLog(int maxCapacity, Level level, ITime time)
        {
            Level = level;
            this.maxCapacity = maxCapacity;
            entries = new Queue<Entry>(maxCapacity);
            // A null clock falls back to Time, the same default the shorter constructor passes.
            this.time = time ?? new Time();
        }

        public Level Level
        {
            get;
            set;
        }

        public override void Write(Level level, string message)
        {
            lock (entries)
            {
                // With maxCapacity 3 and entries A, B, C, writing D dequeues A and leaves B, C, D.
                // Write stores whatever it is given; the Level property is consulted only by
                // IsEnabled.
                if (entries.Count == maxCapacity)
                {
                    entries.Dequeue();
                }

                entries.Enqueue(new Entry(time.Now, level, message));
            }
        }

        public Entry[] ToArray()
        {
            lock (entries)
            {
                return entries.ToArray();
            }
        }

        public override bool IsEnabled(Level level)
        {
            // Compares by the order of the Level enum, so a log set to Warning accepts Warning and
            // every level ordered above it.
            return level >= Level;
        }

        public int Count
        {
            get
            {
                lock (entries)
                {
                    return entries.Count;
                }
            }
        }

        public IEnumerator<Entry> GetEnumerator()
        {
            List<Entry> list;

            // Copies the entries into a list under the lock and enumerates the copy, so iteration
            // never holds the lock and is not affected by later writes.
            lock (entries)
            {
                list = new List<Entry>(entries);
            }

            return list.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Holds one write as given: the clock time at the moment of writing, the level and the
        /// text.
        /// </summary>
        public class Entry
        {
            public DateTime TimeStamp
            {
                get;
                private set;
            }

            public Level Level
            {
                get;
                private set;
            }

            public string Message
            {
                get;
                private set;
            }

            public Entry(DateTime time, Level level, string message)
            {
                TimeStamp = time;
                Level = level;
                Message = message;
            }
        }
    }
}
