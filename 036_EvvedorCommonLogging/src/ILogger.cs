/*
 * Declares the logging contract: five severity methods that each take an event id, a message that
 * may hold format items, and its arguments, plus MethodLog for entry and exit messages.
 */
namespace Evvedor.Common.Logging
{
    public interface ILogger
    {
        void Error(string eventId, string message, params object[] parameters);

        void Fatal(string eventId, string message, params object[] parameters);

        void Info(string eventId, string message, params object[] parameters);

        /// <summary>
        /// isStarting selects whether the message reads entering or exiting.
        /// </summary>
        void MethodLog(string eventId, bool isStarting = true);

        void Trace(string eventId, string message, params object[] parameters);

        void Warning(string eventId, string message, params object[] parameters);
    }
}
