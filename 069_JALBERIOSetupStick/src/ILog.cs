using System;
using System.IO;
using System.Linq.Expressions;

namespace JALBERIO.Setup.Stick
{
    public interface ILog
    {
        // Log file for the bundle
        FileInfo BundleLog { get; }

        // Write messages to the log file
        void LogMessage(string message);
        /// <summary>
        /// Writes several messages in one call.
        /// </summary>
        void LogMessage(string[] messages);

        // Show the value of a property of an object
        void LogProperty<T,R>(T instance, Expression<Func<T,R>> expression);
        
        // Show the value of the variable in the engine
        void LogEngineVariable(string variableName);

        // Show the exception details
        void LogException(Exception e);
    }
}
