/*
 * Builds exception text: one method flattens an inner-exception chain into a single string, and
 * the other formats a template but falls back to the raw template when formatting fails.
 */
using System;
using System.Text;

namespace Evvedor.Common.Exceptions
{
    public static class ExceptionHelper
    {
        public static string GetExceptionMessageFullTree(Exception ex)
        {
            var s = new StringBuilder();
            s.Append(ex.Message);
            // The outer exception adds only its message, while each inner one adds its message
            // followed directly by its stack trace.
            for (Exception inner = ex.InnerException; inner != null; inner = inner.InnerException)
            {
                s.Append("\n\nInner exception:\n");
                s.Append(inner.Message);
                s.Append(inner.StackTrace);
            }
            return s.ToString();
        }

        public static string GetResourceMessage(string value, params object[] parameters)
        {
            try
            {
                return String.Format(value, parameters);
            }
            catch (FormatException)
            {
                // ignore the invalid formatting, return the key as value
            }
            // Reached after a FormatException, such as "{1}" given one parameter.
            return value;
        }
    }
}
