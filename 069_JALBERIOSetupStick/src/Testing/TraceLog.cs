/*
 * An ILog that writes messages to System.Diagnostics.Trace, one line per message, so output goes
 * to whatever trace listeners are configured.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace JALBERIO.Setup.Stick.Testing
{
    public class TraceLog : ILog
    {
        public TraceLog() {

        }
        public TraceLog(FileInfo BundleLog)
        {
            this.BundleLog = BundleLog;
        }

        #region Properties
        public FileInfo BundleLog { get; private set; }
        #endregion

        public void Log(string argumentName)
        {
            throw new NotImplementedException();
        }
        /// <summary>
        /// Exceptions are reduced to their Message; the type and stack trace are not written.
        /// </summary>
        public void Log(Exception e)
        {
            LogException(e);
        }
        public void Log(string[] text)
        {
            LogMessage(text);
        }
        public void Log<T,R>(T instance, System.Linq.Expressions.Expression<Func<T,R>> expression)
        {
            throw new NotImplementedException();
        }
        public void LogEngineVariable(string variableName)
        {
            throw new NotImplementedException();
        }
        public void LogException(Exception e)
        {
            Trace.WriteLine(e.Message);
        }
        /// <summary>
        /// Each array entry becomes its own trace line, and an empty array writes nothing.
        /// </summary>
        public void LogMessage(string[] messages)
        {
            foreach (var message in messages)
            {
                LogMessage(message);
            }
        }
        public void LogMessage(string message)
        {
            Trace.WriteLine(message);
        }
        public void LogProperty<T,R>(T instance, System.Linq.Expressions.Expression<Func<T,R>> expression)
        {
            throw new NotImplementedException();
        }
    }
}
