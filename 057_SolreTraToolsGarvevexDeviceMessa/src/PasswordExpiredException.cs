/*
 * A LoginException subtype whose only constructor takes both a message and an inner exception.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    public class PasswordExpiredException : LoginException
    {
        public PasswordExpiredException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
