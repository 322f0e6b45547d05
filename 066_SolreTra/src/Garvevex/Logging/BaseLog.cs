/*
 * Gives subclasses the shared part of an ILog, so a subclass implements only Write(level, message)
 * and IsEnabled(level). Every level-named helper and Is* property here passes through one of those
 * two. The overloads that take an exception build one combined string and hand it to the
 * two-argument Write, so a subclass that filters or routes by level treats exception messages
 * exactly like plain ones.
 */
using System;

namespace SolreTra.Garvevex.Logging
{
    public abstract class BaseLog : ILog
    {
        public abstract void Write(Level level, string message);

        public abstract bool IsEnabled(Level level);

        public virtual void Write(Level level, string message, Exception exception)
        {
            // Joins the message and the exception with a newline, and string concatenation adds
            // the exception's ToString text. Any level filtering is left to the subclass's Write.
            var traceMessage = message + "\n" + exception;
            Write(level, traceMessage);
        }

        public virtual void Error(string message)
        {
            Write(Level.Error, message);
        }

        public virtual void Error(string message, Exception exception)
        {
            Write(Level.Error, message, exception);
        }

        public virtual void Warning(string message)
        {
            Write(Level.Warning, message);
        }

        public virtual void Warning(string message, Exception exception)
        {
            Write(Level.Warning, message, exception);
        }

        public virtual void Info(string message)
        {
            Write(Level.Info, message);
        }

        public virtual void Info(string message, Exception exception)
        {
            Write(Level.Info, message, exception);
        }

        public virtual void Verbose(string message)
        {
            Write(Level.Verbose, message);
        }

        public virtual void Verbose(string message, Exception exception)
        {
            Write(Level.Verbose, message, exception);
        }

        public virtual bool IsError
        {
            get { return IsEnabled(Level.Error); }
        }

        public virtual bool IsWarning
        {
            get { return IsEnabled(Level.Warning); }
        }

        public virtual bool IsInfo
        {
            get { return IsEnabled(Level.Info); }
        }

        public virtual bool IsVerbose
        {
            get { return IsEnabled(Level.Verbose); }
        }
    }
}
