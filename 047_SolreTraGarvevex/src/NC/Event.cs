using System;
using System.Xml;
using System.Xml.Serialization;

using SolreTra.Garvevex;

namespace SolreTra.Garvevex.NC
{
	#region DummySecurityRecord
	/// <summary>
	/// Has no state, only a public parameterless constructor.
	/// </summary>
	public class DummySecurityRecord
	{
		public DummySecurityRecord ()
		{
		}
	}
	#endregion DummySecurityRecord

	
	/// <summary>
	/// Class containing the event information to be sent to Analysis.
	/// </summary>
	[ Serializable, XmlRootAttribute("fms_event", Namespace="http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable=false) ]
	public class Event
	{
		/// <summary>
		/// Fully qualified path of the point (Ex. PARENT_OBJECT_NAME.ANOTHER_PARENT_OBJECT_NAME.NAME)
		/// </summary>
		[ XmlElement("item_name") ]
		public string ItemName;

		/// <summary>
		/// Deprecated, provided for backward compatibility.  
		/// </summary>
		[XmlElement("item_description")]
		public string ItemDescription;

		/// <summary>
		/// True if acknoweledge is required.
		/// </summary>
		[ XmlElement("acknowledge_required") ]
		public bool AcknowledgeRequired;		
		
		/// <summary>
		/// True if send-comand-notification was reuqested by the event.
		/// </summary>
		[ XmlElement ("send_command_notification") ]
		public bool SendCommandNotification;

		/// <summary>
		/// <send> element ID.  This can be matched/linked to a decipher node in the RP.
		/// </summary>
		[ XmlElement ("send_command_reference") ]
		public string SendCommandReference;

		/// <summary>
		/// <send> action element keyed-value.
		/// </summary>
		[ XmlElement ("send_command_identifier") ]
		public string SendCommandIdentifier;

		/// <summary>
		/// Prepared message with alarm parameters filled-in.  (No localization performed!)
		/// </summary>
		[ XmlElement("message")]
		public string Message;

		/// <summary>
		/// Like the other strings above with no initializer, this starts as null, and XmlSerializer
		/// omits a null element from the output.
		/// </summary>
		[ XmlElement("raw_event")]
		public string RawEvent;

		/// <summary>
		/// Generator system name (e.g.: "SolreTra.GarvevexIII" for example)
		/// </summary>
		[ XmlElement("provider_name")]
		public string ProviderName = "";

		/// <summary>
		/// Provider system version (e.g. "2.1.12908.5")
		/// </summary>
		[ XmlElement("provider_version")]
		public string ProviderVersion = "";

		/// <summary>
		/// Day/Time of event
		/// </summary>
		[ XmlElement("detection_timestamp")]
		public TimeStamp DetectionTimestamp = new TimeStamp();

		/// <summary>
		///  Event record creation time on the provider system.
		/// </summary>
		[ XmlElement("creation_timestamp")]
		public TimeStamp CreationTimestamp = new TimeStamp();

		/// <summary>
		/// When the event was received.
		/// </summary>
		[ XmlElement("reception_timestamp")]
		public TimeStamp ReceptionTimestamp = new TimeStamp();

		/// <summary>
		/// Language identifier.
		/// </summary>
		[ XmlElement("language_id")]
		public string LanguageId = "";

		/// <summary>
		/// OEM platform identification chosen for OEM.
		/// </summary>
		[ XmlElement("platform_id")]
		public string PlatformId = "SolreTra.GarvevexIII";

		/// <summary>
		/// Provider-specific customer name.
		/// </summary>
		[ XmlElement("customer_name")]
		public string CustomerName = "";

		/// <summary>
		/// Provider-specific site-name.  (The topmost named point within provider system.)
		/// </summary>
		[ XmlElement("site_name")]
		public string SiteName = "";

		/// <summary>
		/// Provider-specific full path through the provider system. 
		/// </summary>
		[ XmlElement("item_fully_qualified_reference")]
		public string ItemFullyQualifiedReference = "";

		/// <summary>
		/// Type of point that triggered the event.
		/// </summary>
		[ XmlElement("item_type")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum ItemType = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Provider's item-category
		/// </summary>
		[ XmlElement("item_category")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum ItemCategory = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Fields initialized to an empty string or a default object are always written, unlike the
		/// null-default strings above.
		/// </summary>
		[ XmlElement("graphic_fully_qualified_reference")]
		public string GraphicFullyQualifiedReference = "";

		/// <summary>
		/// This is of type "long" in the BACnet protocol.  There seems to be a difference between SHORT_ARRAY
		/// which is primitive type "short" vs. the place where this element is used, which by spec should be "long."
		/// The DotNet type of an unsigned BACnet long is "uint".  To avoid errors, changes to this value may need to be
		/// coordinated with other OEM-teams.
		/// </summary>
		[ XmlElement("priority")]
		public int Priority = 0xff;

		/// <summary>
		/// Type of the event (note that provider-specific values are accounted for inside the substring)
		/// </summary>
		[ XmlElement("event_type")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum EventType = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Event category of the provider.
		/// </summary>
		[ XmlElement("event_category")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum EventCategory = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Every GarvevexEnum field starts as GarvevexEnum(0, 0), so its element is present even if
		/// never set. A default TimeStamp carries DateTime.MinValue and a null time_zone_enum,
		/// which is omitted.
		/// </summary>
		[ XmlElement("current_status")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum CurrentStatus = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Optional.
		/// </summary>
		[ XmlElement("previous_status")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum PreviousStatus = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Optional.
		/// </summary>
		[ XmlElement("value")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum Value = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		/// <summary>
		/// Optional.
		/// </summary>
		[ XmlElement("units")]
		public SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum Units = new 
			SolreTra.Garvevex.DataAccess.DataTypes.GarvevexEnum (0, 0);

		// Identifier of the event, used to refer to it in event lists.
		[ XmlElement ("unique_identifier")]
		public string UniqueIdentifier = "";

		/// <summary>
		/// XmlSerializer needs this parameterless constructor. All defaults come from the field
		/// initializers, including Priority at 0xff, which is 255.
		/// </summary>
		public Event ()
		{
		}
	}
}
