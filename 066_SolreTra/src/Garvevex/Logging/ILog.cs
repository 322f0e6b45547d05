/*
 * Defines severity levels and a logging contract. Messages are written at a level, with or without
 * an exception, through Write or the per-level shortcuts. IsEnabled and the Is flags let callers
 * check a level before building a message.
 */
#region Using Directives

using System;

#endregion // Using Directives

namespace SolreTra.Garvevex.Logging
{
    [CLSCompliant(true)]
    public enum Level
    {
        /// <summary>
        /// Higher numbers are more severe, from Catastrophic at 9000 down to Verbose at 1000.
        /// </summary>
        Catastrophic = 9000,
        Error = 8000,
        Warning = 7000,
        Info = 6000,
        Verbose = 1000,
        Off = 0,     // Nothing should be logging with this level, so if it is off, nothing gets logged.

        // The names 067's clients log with.
        ERROR = Error,
        /// <summary>
        /// These names reuse existing values rather than adding levels, so DEBUG, Debug and Verbose
        /// are all 1000.
        /// </summary>
        WARNING = Warning,
        INFO = Info,
        DEBUG = Verbose,
        Debug = Verbose,
    }

    public interface ILog
    {
        void Write(Level level, string message);
        void Write(Level level, string message, Exception exception);

        void Error(string message);
        void Error(string message, Exception exception);

        void Warning(string message);
        void Warning(string message, Exception exception);

        void Info(string message);
        void Info(string message, Exception exception);

        void Verbose(string message);
        void Verbose(string message, Exception exception);

        bool IsEnabled(Level level);

        bool IsError { get; }
        bool IsWarning { get; }
        bool IsInfo { get; }
        bool IsVerbose { get; }
    } // ILog
}
