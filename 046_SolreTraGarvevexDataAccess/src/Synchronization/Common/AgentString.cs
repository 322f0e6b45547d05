/*
 * Looks up message text by key in the embedded AgentStrings resources. If the lookup throws, a
 * warning is logged through AgentLog and the caller gets an empty string, so a lookup failure
 * never reaches the caller as an exception.
 */
using System;
using System.Globalization;
using System.Resources;
using System.Reflection;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    internal class AgentString
    {
        private static readonly ResourceManager rm;
        private static readonly CultureInfo ci;

        static AgentString()
        {
            // now get the resource files
            rm = new ResourceManager("SolreTra.Garvevex.DataAccess.Synchronization.Common.AgentStrings", Assembly.GetExecutingAssembly());
            // Every lookup uses this culture, which is built from the invariant culture's name, so
            // the text returned does not change with the thread's UI culture.
            ci = new CultureInfo(CultureInfo.InvariantCulture.Name);
        }

        internal static string Get(string name)
        {
            string messageToReturn = string.Empty;

            try
            {
                // now get the message
                messageToReturn = rm.GetString(name, ci);
            }
            catch (Exception ex)
            {
                // Formats with AgentString-independent text, so this warning still works when the
                // resource set itself cannot be loaded; the caller receives the empty string set
                // before the try.
                AgentLog.WriteWarning(string.Format(CultureInfo.CurrentUICulture, @"Entry missing for {0} in resource file. {1}", name, ex.Message));
            }

            return messageToReturn;
        }
    }
}
