/*
 * Carries a total event count and one Event under a result root; the fms_event element is omitted
 * while TopEvent is null.
 */
using System;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.NC
{
	[Serializable]
	[XmlRoot("result", IsNullable=false)]
	public class TopEventResult
	{
		[XmlElement("total_events")]
		public int TotalEvents;

		[XmlElement("fms_event")]
		public Event TopEvent = null;

		public TopEventResult() 
		{}

	}
}
