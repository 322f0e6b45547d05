/*
 * A LoginException subtype: catching LoginException also catches it, while catching this type
 * singles out this case.
 */
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    public class AccountLockedOutException : LoginException
    {
        public AccountLockedOutException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
