using System;
using System.Collections.Generic;
using SolreTra.Garvevex.Xms;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Xms
{
    /// <summary>
    /// Interface for Asynchronous Xml Blob Editor CRUD operations
    /// </summary>
    public interface IXmsDataStore
    {
        /// <summary>
        /// Retrieve a list of Modifiable Json Blobs.
        /// </summary>
        /// <param name="jsonType">Type of Json Blobs</param>
        /// <param name="callback">Callback delegate</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>List of Modifiable Json Blobs</returns>
        IAsyncResult BeginGetAllModifiableJsonBlobs(JsonBlobType jsonType, AsyncCallback callback, object callerState);

        /// <summary>
        /// Retrieve a list of Modifiable Json Blobs.
        /// </summary>
        /// <param name="jsonType">Type of Json Blobs</param>
        /// <param name="callback">Callback delegate</param>
        /// <param name="callerState">Caller state</param>
        /// <returns>List of Modifiable Json Blobs</returns>
        IAsyncResult BeginGetAllModifiableJsonBlobs(String jsonType, AsyncCallback callback, object callerState);

        /// <summary>
        /// End the get modifiable json blobs request
        /// </summary>
        /// <param name="asyncResult">Result to end</param>
        /// <returns>json blobs of the given type</returns>
        List<ModifiableJsonBlobReference> EndGetAllModifiableJsonBlobs(IAsyncResult asyncResult);
    }
}
