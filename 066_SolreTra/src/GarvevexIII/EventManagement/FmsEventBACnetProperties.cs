using System;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.GarvevexIII.EventManagement
{
	#region --- class FmsEventBACnetProperties ---
	/// <summary>
	/// XML element representing OmsEvent BACnet properties for a single OMS event.
	/// </summary>
	[Serializable]
	[XmlRoot("bacnet_properties",
		 Namespace="http://solretra.com/GarvevexIII/2002/1/EventAndAudit",
		 IsNullable=false)]
	public class FmsEventBACnetProperties
	{
		/// <summary>
		/// No-argument constructor is a requirement for XMLSerializer class.
		/// </summary>
		public FmsEventBACnetProperties()
		{
		}

		/// <summary>
		/// Creates an instance of OMS Event BACnet properties.
		/// </summary>
		/// <param name="bacnetDevice">BACnetDevice ObjectIdentifier</param>
		/// <param name="bacnetPoint">BACnetPoint ObjectIdentifier</param>
		/// <param name="bacnetTimestampType">BACnet Timestamp Type</param>
		/// <param name="bacnetTimestamp">BACnet Timestamp</param>
		public FmsEventBACnetProperties (uint bacnetDevice, uint bacnetPoint,
				BACnetTimestampTypeEnum bacnetTimestampType, uint bacnetTimestamp)
		{
			BACnetDevice = bacnetDevice;
			BACnetPoint = bacnetPoint;
			BACnetTimestampType = bacnetTimestampType;
			BACnetTimestamp = bacnetTimestamp;
		}

		/// <summary>
		/// BACnet device is represented as BACnet object identifier.
		/// </summary>
		[XmlElement("bacnet_device")]
		public uint BACnetDevice { get; set; }

		/// <summary>
		/// BACnet point is represented as BACnet object identifier.
		/// </summary>
		[XmlElement("bacnet_point")]
		public uint BACnetPoint { get; set; }

		/// <summary>
		/// <see href="BACnetTimestampTypeEnum">BACnet</see> environment enumeration
		/// kind of timestamp consisting of local or utc.
		/// </summary>
		[XmlElement("bacnet_timestamp_type")]
		public BACnetTimestampTypeEnum BACnetTimestampType { get; set; }

		/// <summary>
		/// <see href="BACnetTimeStamp">BACnet</see> environment timestamp.
		/// </summary>
		[XmlElement("bacnet_timestamp")]
		public uint BACnetTimestamp { get; set;}

		/// <summary>
		/// A readable representation of the instance.
		/// </summary>
		/// <returns>
		/// A <see cref="string">String</see> listing the BACnet properties.
		/// </returns>
		public override string ToString()
		{
			// For display only. The field order here differs from the encoded order.
			return string.Format ("BACnet Device BACoid: {0}, BACnet Point BACoid: {1}, " +
					"BACnet Timestamp: {2}, BACnet Timestamp Type: {3}",
					BACnetDevice.ToString(), BACnetPoint.ToString(),
					BACnetTimestamp.ToString(), BACnetTimestampType.ToString() );
		}

		/// <summary>
		/// Estimated BACnet encoded maximum size.
		/// </summary>
		[XmlIgnore]
		public int BACnetMaxSize
		{
			get
			{
				// Two unsigned identifiers at four bytes each, plus two tagged values at 2 + 4
				// bytes each: 4 + 4 + 6 + 6 = 20 bytes. Keep this in step with Encode when adding
				// fields.
				return
					sizeof(uint) +
					sizeof(uint) +
					2 + sizeof(uint) +
					2 + sizeof(uint);
			}
		}


		/// <summary>
		/// Encodes BACnetEventProperties using wrtr.
		/// </summary>
		/// <param name="wrtr"><see href="BACnetWriter">Writer instance</see></param>
		public void Encode (BACnetWriter wrtr)
		{
			// Fields are written in this order: device, point, timestamp type, timestamp. Decode
			// reads them back in the same order, so both methods must change together.
			wrtr.WriteUnsignedAP (BACnetDevice);
			wrtr.WriteUnsignedAP (BACnetPoint);
			wrtr.WriteEnumAP ((Enum) BACnetTimestampType);
			wrtr.WriteUnsignedAP (BACnetTimestamp);
		}

		/// <summary>
		/// Decode BACnetEventProperties using rdr.
		/// </summary>
		/// <param name="rdr"><see href="BACnetReader">Reader instance</see></param>
		public void Decode (BACnetReader rdr)
		{
			// Reads must mirror the order in Encode. A field out of place would decode into the
			// wrong property without any type error.
			BACnetDevice = rdr.ReadUnsignedAP();
			BACnetPoint = rdr.ReadUnsignedAP();
			// The raw enumeration value is cast without a range check, so an unknown value is kept
			// as an undefined member.
			BACnetTimestampType = (BACnetTimestampTypeEnum) rdr.ReadEnumAP();
			BACnetTimestamp = rdr.ReadUnsignedAP();
		}
	}
	#endregion

}
