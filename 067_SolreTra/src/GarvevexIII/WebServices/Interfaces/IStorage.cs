/*
 * Stores a samples request for a reference and returns a string result.
 */
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IStorage
    {
        string StoreSamples(string reference, storeSamplesRequest storageRequest);
    }
}
