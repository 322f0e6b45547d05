/*
 * Writes log lines through the WiX engine of the given bootstrapper application. Everything goes
 * at Standard level except exceptions, which go at Error level. LogProperty takes the name from
 * the lambda that reads the value, so callers log "name: value" without typing the name as a
 * string.
 */
using System;
using System.IO;
using System.Linq.Expressions;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.Engines
{
    public class EngineLog : ILog
    {
        BootstrapperApplication bootstrapperApplication;

        public FileInfo BundleLog { get; private set; }

        public EngineLog(BootstrapperApplication bootstrapperApplication)
        {
            this.bootstrapperApplication = bootstrapperApplication;

            // Only the log file's path is taken from the engine here; the file is not opened.
            BundleLog = new FileInfo(this.bootstrapperApplication.Engine.StringVariables["WixBundleLog"]);
        }

        public void LogMessage(string message)
        {
            this.bootstrapperApplication.Engine.Log(LogLevel.Standard, message);
        }

        public void LogMessage(string[] messages)
        {
            foreach (var message in messages)
            {
                LogMessage(message);
            }
        }

        public void LogProperty<T, R>(T instance, System.Linq.Expressions.Expression<System.Func<T, R>> expression)
        {
            // For x => x.sequence with sequence Install, the line is "sequence: Install". The
            // expression is compiled again on every call.
            LogMessage(GetNameFrom(expression.Body) + ": " + expression.Compile().Invoke(instance));
        }

        /// <summary>
        /// A member access gives the member name and a method call gives the method name. Any other
        /// body is cast to a unary expression wrapping a member access, and a body of another shape
        /// throws InvalidCastException.
        /// </summary>
        static string GetNameFrom(Expression body)
        {
            if (body is MemberExpression)
            {
                return ((MemberExpression)body).Member.Name;
            }
            else if (body is MethodCallExpression)
            {
                return ((MethodCallExpression)body).Method.Name;
            }
            else
            {
                return ((MemberExpression)((UnaryExpression)body).Operand).Member.Name;
            }
        }

        public void LogEngineVariable(string variableName)
        {
            // A variable the engine does not hold is skipped without writing a log line.
            if (this.bootstrapperApplication.Engine.StringVariables.Contains(variableName))
            {
                this.bootstrapperApplication.Engine.Log(LogLevel.Standard, variableName + ": " + this.bootstrapperApplication.Engine.StringVariables[variableName]);
            }
        }

        public void LogException(Exception e)
        {
            this.bootstrapperApplication.Engine.Log(LogLevel.Error, e.Message);
            this.bootstrapperApplication.Engine.Log(LogLevel.Error, e.StackTrace);
            // Only one level of inner exception is logged, and only its message.
            if (e.InnerException != null)
            {
                this.bootstrapperApplication.Engine.Log(LogLevel.Error, e.InnerException.Message);
            }
        }
    }
}
