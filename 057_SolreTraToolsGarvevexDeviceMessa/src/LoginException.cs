/*
 * Common base for the three login exceptions here, so one catch can handle all of them.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    public class LoginException : Exception
    {
        public LoginException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
