/*
 * Names three timestamp kinds; XmlEnum makes XML carry the digits 0 to 2.
 */
using System;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.EventManagement
{
	public enum BACnetTimestampTypeEnum : uint
	{
		[XmlEnum("0")] TimeOnly = 0,
		[XmlEnum("1")] Sequence = 1,
		[XmlEnum("2")] DateTime = 2
	}
}
