/*
 * Chooses whether the target is a device or a site.
 */
namespace SolreTra.Garvevex.ObjectInterface
{
    public enum DestinationObject
    {
        Device,
        Site
    }
}
