/*
 * Extension methods on ILogger that put an event id and a colon before each message, then call the
 * matching level. Error, Warning, Fatal, Info and Trace map to LogError, LogWarning, LogCritical,
 * LogInformation and LogTrace, and MethodLog writes entry or exit markers at Information level.
 */
using Microsoft.Extensions.Logging;

namespace Evvedor.Service.NextGen.Constants
{
    public static class Logger
    {
        public static void MethodLog( this ILogger logger, string eventId, bool isEntry = true )
        {
            // For example, eventId "Load" with isEntry false logs "Load: Exiting to Load", so the
            // id appears twice.
            string message = string.Format( "{0} {1}", ( isEntry ? "Entering to" : "Exiting to" ), eventId );
            logger.LogInformation( eventId + ": " + message );
        }

        public static void Error( this ILogger logger, string eventId, string message, params object?[] parameters )
        {
            // The prefix joins the message template, so braces inside eventId are read as
            // placeholders that parameters fill.
            logger.LogError( eventId + ": " + message, parameters );
        }

        public static void Warning( this ILogger logger, string eventId, string message, params object?[] parameters )
        {
            logger.LogWarning( eventId + ": " + message, parameters );
        }

        public static void Fatal( this ILogger logger, string eventId, string message, params object?[] parameters )
        {
            logger.LogCritical( eventId + ": " + message, parameters );
        }

        public static void Info( this ILogger logger, string eventId, string message, params object?[] parameters )
        {
            logger.LogInformation( eventId + ": " + message, parameters);
        }

        public static void Trace( this ILogger logger, string eventId, string message, params object?[] parameters )
        {
            logger.LogTrace(eventId + ": "+ message, parameters);
        }
    }
}
