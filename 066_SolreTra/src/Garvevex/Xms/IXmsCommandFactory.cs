using System.Collections.Generic;
using SolreTra.Garvevex.Xms;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Xms
{
    /// <summary>
    /// Command Factory used to create all Json data commands
    /// </summary>
    public interface IXmsCommandFactory
    {
        /// <summary>
        /// Create the Modifiable Json Blob access command
        /// </summary>
        /// <param name="jsonType">The type of Json Blobs that you are interested in retrieving</param>
        /// <returns>The Modifiable Json Blob command</returns>
        ICommand<List<ModifiableJsonBlobReference>> CreateGetAllModifiableJsonBlobsCommand(JsonBlobType jsonType);

        /// <summary>
        /// Create the Modifiable Json Blob access command
        /// </summary>
        /// <param name="jsonType">The type of Json Blobs that you are interested in retrieving</param>
        /// <returns>The Modifiable Json Blob command</returns>
        ICommand<List<ModifiableJsonBlobReference>> CreateGetAllModifiableJsonBlobsCommand(string jsonType);
    }
}
