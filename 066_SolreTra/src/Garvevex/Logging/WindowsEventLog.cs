/*
 * Writes messages to a Windows event log, putting the component name in front of each one and
 * turning the Level into an event entry type.
 */
using System;
using System.Diagnostics;

namespace SolreTra.Garvevex.Logging
{
    public class WindowsEventLog : BaseLog
    {
        private readonly EventLog eventLog;
        private readonly string componentName;
        private readonly Level level;

        public WindowsEventLog(string logName, string componentName, Level level)
        {
            if (string.IsNullOrEmpty(componentName))
            {
                throw new ArgumentException("componentName must be specified", "componentName");
            }

            // The log name also serves as the event source, so entries appear under a source with
            // the same name as the log.
            eventLog = new EventLog(logName) { Source = logName };
            this.componentName = componentName;
            this.level = level;
        }

        public override void Write(Level level, string message)
        {
            // Write does not check the configured level; only IsEnabled does.
            var entryType = ConvertLevelToEntryType(level);
            eventLog.WriteEntry(componentName + ": " + message, entryType);
        }

        private static EventLogEntryType ConvertLevelToEntryType(Level level)
        {
            // Levels at or above Error become Error, levels below Warning become Information, and
            // Warning, plus anything ordered between Warning and Error, becomes Warning.
            if (level >= Level.Error)
            {
                return EventLogEntryType.Error;
            }

            if (level < Level.Warning)
            {
                return EventLogEntryType.Information;
            }

            return EventLogEntryType.Warning;
        }

        public override bool IsEnabled(Level level)
        {
            return level >= this.level;
        }
    }
}
