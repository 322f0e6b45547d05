/*
 * Asynchronous Begin/End pair for a device rename check; here the request comes after the callback
 * and caller state.
 */
using System;

namespace SolreTra.Garvevex.DeviceCache
{
    public interface IDeviceCacheRepository
    {
        IAsyncResult BeginDeviceRenameCheck(AsyncCallback callback, object callerState, DeviceRenameRequest deviceRenameRequest);
        bool EndDeviceRenameCheck(IAsyncResult asyncResult);
    }
}
