/*
 * Sends each log call out to several ILog instances, so callers can treat them as one log.
 */
using System.Collections.Generic;

namespace SolreTra.Garvevex.Logging
{
    public sealed class LogCollection : BaseLog
    {
        private readonly List<ILog> logs;

        public LogCollection(IEnumerable<ILog> logs)
        {
            // Copies the sequence, so later changes to the caller's collection have no effect
            // here. A null argument gives an empty list that writes nowhere and reports every
            // level disabled.
            this.logs = logs == null ? new List<ILog>() : new List<ILog>(logs);
        }

        public override void Write(Level level, string message)
        {
            logs.ForEach(log => log.Write(level, message));
        }

        public override bool IsEnabled(Level level)
        {
            foreach (var log in logs)
            {
                if (log.IsEnabled(level))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
