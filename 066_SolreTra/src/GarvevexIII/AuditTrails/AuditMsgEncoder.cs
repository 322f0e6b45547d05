/*
 * Adapts AuditMsg to BACnetEncoder: Encode forwards to the message's own Encode, and Decode fills
 * a new message from the reader.
 */
using SolreTra.Garvevex.BACnet;

namespace SolreTra.GarvevexIII.AuditTrails
{
	public class AuditMsgEncoder : BACnetEncoder<AuditMsg>
	{
        public static readonly AuditMsgEncoder Instance = new AuditMsgEncoder();

		public override void Encode(AuditMsg data, BACnetWriter writer)
		{
            data.Encode(writer);
		}

		public override AuditMsg Decode(BACnetReader reader)
		{
            // Each Decode call builds a new message, so results never share an instance.
            AuditMsg auditMessage = new AuditMsg();
			auditMessage.Decode(reader);
			return auditMessage;
		}
	}
}
