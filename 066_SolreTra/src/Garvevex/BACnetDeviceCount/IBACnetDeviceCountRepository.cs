/*
 * Counts BACnet devices asynchronously: the IAsyncResult from Begin must be passed to End to get
 * the count.
 */
using System;

namespace SolreTra.Garvevex.BACnetDeviceCount
{
    public interface IBACnetDeviceCountRepository
    {
        IAsyncResult BeginBACnetDeviceCount(string reference, AsyncCallback callback, object callerState);
        int EndBACnetDeviceCount(IAsyncResult asyncResult);
    }
}
