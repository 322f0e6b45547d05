/*
 * Implements ILog as a sink that does nothing: every Write and level method discards its input.
 * IsEnabled and the four Is* properties all report false, so callers that check first can skip
 * building messages.
 */
using System;

namespace SolreTra.Garvevex.Logging
{
    public class DummyLog : ILog
    {
        public void Write(Level level, string message)
        {
        }

        public void Write(Level level, string message, Exception exception)
        {
        }

        /// <summary>
        /// Returns false for every level with no configuration behind it. Because this class does
        /// not derive from BaseLog, each exception overload below needs its own empty body.
        /// </summary>
        public bool IsEnabled(Level level)
        {
            return false;
        }

        public bool IsError
        {
            get { return false; }
        }

        public bool IsWarning
        {
            get { return false; }
        }

        public bool IsInfo
        {
            get { return false; }
        }

        public bool IsVerbose
        {
            get { return false; }
        }

        public void Error(string message)
        {
        }

        public void Error(string message, Exception exception)
        {
        }

        public void Warning(string message)
        {
        }

        public void Warning(string message, Exception exception)
        {
        }

        public void Info(string message)
        {
        }

        public void Info(string message, Exception exception)
        {
        }

        public void Verbose(string message)
        {
        }

        public void Verbose(string message, Exception exception)
        {
        }
    }
}
