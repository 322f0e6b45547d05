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

		/// <summary>An element with no set id.</summary>
		public GarvevexEnum(ushort elementId)
		{
			this.elementId = elementId;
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

		/// <summary>The set id as text, or null when the value has no set.</summary>
		[XmlIgnore]
		public string SetIdString
		{
			get { return setIncluded ? setId.ToString() : null; }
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
