/*
 * Lets a type supply the encoder that converts its values to and from bytes.
 */
namespace SolreTra.Garvevex.BACnet
{
    public interface IBACnetEncodable<T>
    {
        IBACnetEncoder<T> GetEncoder();
    }
}
