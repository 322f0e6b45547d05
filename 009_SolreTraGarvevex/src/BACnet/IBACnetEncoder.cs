/*
 * Converts values of T to and from bytes, either standalone or through a shared writer or reader.
 */
namespace SolreTra.Garvevex.BACnet
{
    public interface IBACnetEncoder<T>
    {
        byte[] Encode(T data);

        void Encode(T data, BACnetWriter writer);

        T Decode(byte[] payload);

        T Decode(BACnetReader reader);
    }
}
