using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.Logging
{
    /// <summary>
    /// Ensures that each logged message is unique, throwing out duplicates (there is no time span; writing the same
    /// message again will be discarded).
    /// </summary>
    public sealed class UniqueMessageLog : BaseLog
    {
        /// <summary>
        /// Keys are lowercased messages; values are unused.
        /// </summary>
        private readonly ILog baseLog;
        /// <summary>
        /// Grows with every distinct message until Reset; not synchronized for concurrent writers.
        /// </summary>
        private readonly Dictionary<string, string> messages;

        public UniqueMessageLog(ILog baseLog)
        {
            if (baseLog == null)
            {
                throw new ArgumentNullException("baseLog");
            }

            this.baseLog = baseLog;
            messages = new Dictionary<string, string>();
        }

        /// <summary>
        /// Duplicates are compared case-insensitively via ToLower; a null message throws.
        /// </summary>
        public override void Write(Level level, string message)
        {
            if (IsEnabled(level) && IsUnique(message))
            {
                baseLog.Write(level, message);
                // Added after the write, so a message is recorded only once the base log has
                // accepted it.
                messages.Add(message.ToLower(), null);
            }
        }

        public override bool IsEnabled(Level level)
        {
            return baseLog.IsEnabled(level);
        }

        private bool IsUnique(string message)
        {
            return !messages.ContainsKey(message.ToLower());
        }

        /// <summary>
        /// Resets the collection, allowing duplicate messages to be logged.
        /// </summary>
        public void Reset()
        {
            messages.Clear();
        }
    }
}
