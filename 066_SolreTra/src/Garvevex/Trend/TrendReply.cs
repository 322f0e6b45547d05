using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Simple trend reply that retrieves a write status.  Either successful or not
    /// </summary>
    public class TrendReply
    {
        /// <summary>
        /// These are shared singleton instances. The constructor is private, so outside code
        /// obtains a reply only through these fields or Decode.
        /// </summary>
        public static readonly TrendReply Success = new TrendReply(Status.Success);
        public static readonly TrendReply Failure = new TrendReply(Status.Failure);

        private readonly Status status;

        private TrendReply(Status status)
        {
            this.status = status;
        }

        /// <summary>
        /// The result of the operation encoded as a MI status
        /// </summary>
        public Status Status
        {
            get { return this.status; }
        }

        /// <summary>
        /// Encodes this instance.
        /// </summary>
        /// <returns>Encoded trend reply packet</returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            writer.WriteEnumAP(this.status);
            return writer.ToArray();
        }

        /// <summary>
        /// Decodes the specified payload into a TrendReply instance.
        /// </summary>
        /// <param name="payload">The encoded trend reply payload.</param>
        /// <returns></returns>
        public static TrendReply Decode(byte[] payload)
        {
            var reader = new BACnetReader(payload);
            // The status is read as a 16-bit enum and cast to Status without any range check, so
            // any received value becomes a new TrendReply rather than one of the shared instances.
            var status = reader.ReadEnum16AP();
            return new TrendReply((Status) status);
        }
    }
}
