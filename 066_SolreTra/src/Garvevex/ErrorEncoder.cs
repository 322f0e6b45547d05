using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// Encodes an error status as an enumerated application value.
    /// </summary>
    public sealed class ErrorEncoder : BACnetEncoder<ushort>
    {
        public static readonly ErrorEncoder Instance = new ErrorEncoder();

        public override void Encode(ushort data, BACnetWriter writer)
        {
            writer.WriteEnumAP(data);
        }

        public override ushort Decode(BACnetReader reader)
        {
            return reader.ReadEnum16AP();
        }
    }
}
