/*
 * Another LoginException subtype, which passes its message and inner exception straight to the
 * base constructor.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    public class InvalidCredentialsException : LoginException
    {
        public InvalidCredentialsException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
