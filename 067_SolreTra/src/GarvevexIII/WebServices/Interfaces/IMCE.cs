/*
 * Resolves a reference string from BACnet object and device class and instance identifiers.
 */
namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IMce
    {
        string GetRefFromBACnetOid(string reference, int classID, int BACnetInstance, int deviceClassId, int deviceBACnetInstance);
    }
}
