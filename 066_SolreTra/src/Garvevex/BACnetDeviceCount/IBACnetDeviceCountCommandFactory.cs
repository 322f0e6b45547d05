/*
 * Builds an integer-result command that counts BACnet devices for a given reference.
 */
using SolreTra.Garvevex;
namespace SolreTra.Garvevex.BACnetDeviceCount
{
    public interface IBACnetDeviceCountCommandFactory
    {
        ICommand<int> CreateBACnetDeviceCountCommand(string reference);
    }
}
