/*
 * Extends the asynchronous login contract with a Begin/End pair that logs in while replacing the
 * user's password.
 */
using System;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAsyncSecureLoginService : IAsyncLoginService
    {
        IAsyncResult BeginLoginResetPasswordOverSecureConnection(string userName, string password, string newPassword, AsyncCallback callback, object asyncState);

        int EndLoginResetPasswordOverSecureConnection(IAsyncResult asyncResult);
    }
}
