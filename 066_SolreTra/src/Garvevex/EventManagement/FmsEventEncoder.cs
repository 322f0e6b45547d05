/*
 * Adapts FmsEvent to the BACnetEncoder base by delegating to the event itself. Encoding calls the
 * event's own Encode on the writer, and decoding builds an empty event and fills it from the
 * reader with its Decode.
 */
namespace SolreTra.Garvevex.EventManagement
{
    using SolreTra.Garvevex.BACnet;

    using FmsEvent = SolreTra.GarvevexIII.EventManagement.FmsEvent;

    /// <summary>
    /// Codec for encoding or decoding an <see cref="FmsEvent"/>
    /// </summary>
    public class FmsEventEncoder : BACnetEncoder<FmsEvent>
    {
        /// <summary>
        /// Shared instance; the encoder has no fields of its own, so one object can serve every
        /// caller.
        /// </summary>
        public static readonly FmsEventEncoder Instance = new FmsEventEncoder();

        /// <inheritdoc />
        public override void Encode(FmsEvent data, BACnetWriter writer)
        {
            data.Encode(writer);
        }

        /// <inheritdoc />
        public override FmsEvent Decode(BACnetReader reader)
        {
            var value = new FmsEvent();

            value.Decode(reader);

            return value;
        }
    }
}
