using System;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	/// <summary>
	/// An enum value: the id of its enum set and of its element, written as
	/// &lt;x set="setId"&gt;elementId&lt;/x&gt;.
	/// </summary>
	[Serializable]
	public class GarvevexEnum
	{
		protected bool setIncluded;
		protected ushort setId;
		protected ushort elementId;

		public GarvevexEnum()
		{
		}

		public GarvevexEnum(ushort setId, ushort elementId)
		{
			this.setId = setId;
			this.setIncluded = true;
			this.elementId = elementId;
		}

		[XmlAttribute("set")]
		public ushort SetId
		{
			get { return setId; }
			set { setId = value; setIncluded = true; }
		}

		[XmlIgnore]
		public bool SetIdSpecified
		{
			get { return setIncluded; }
		}

		[XmlText]
		public ushort ElementId
		{
			get { return elementId; }
			set { elementId = value; }
		}
	}
}
