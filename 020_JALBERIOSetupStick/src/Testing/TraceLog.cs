/*
 * ILog implementation that writes to System.Diagnostics.Trace listeners. Exceptions are reduced to
 * their Message, and string arrays are written one line per entry. The single-string Log overload,
 * the expression-based overloads and LogEngineVariable throw NotSupportedException, so plain text
 * has to go through LogMessage.
 */
using JALBERIO.Setup.Stick;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq.Expressions;

namespace JALBERIO.Setup.Stick.Testing
{
    public class TraceLog : ILog
    {
        public TraceLog()
        {

        }

        public TraceLog(FileInfo BundleLog)
        {
            this.BundleLog = BundleLog;
        }

        public FileInfo BundleLog { get; private set; }

        public void Log(String argumentName)
        {
            throw new NotSupportedException();
        }

        public void Log(Exception e)
        {
            this.LogException(e);
        }

        public void Log(String[] text)
        {
            this.LogMessage(text);
        }

        public void Log<T, R>(T instance, Expression<Func<T, R>> expression)
        {
            throw new NotSupportedException();
        }

        public void LogEngineVariable(String variableName)
        {
            throw new NotSupportedException();
        }

        public void LogException(Exception e)
        {
            // Only the exception's message is written; its stack trace and inner exceptions are
            // not.
            Trace.WriteLine(e.Message);
        }

        public void LogMessage(String[] messages)
        {
            foreach (var message in messages)
            {
                this.LogMessage(message);
            }
        }

        public void LogMessage(String message)
        {
            Trace.WriteLine(message);
        }

        public void LogProperty<T, R>(T instance, Expression<Func<T, R>> expression)
        {
            throw new NotSupportedException();
        }
    }
}
