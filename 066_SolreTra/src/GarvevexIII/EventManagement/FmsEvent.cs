using System;
using System.Globalization;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using System.Runtime.InteropServices;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.GarvevexIII.EventManagement
{
    /// <summary>
    /// Defines an FMS 'fms_event'
    /// </summary>
    [Serializable]
    [XmlRootAttribute("fms_event", Namespace = "http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable = false)]
    public sealed class FmsEvent
    {

        #region Constants

        /// <summary>
        /// This value is not used anywhere in this class.
        /// </summary>
        private const uint InvalidBacoid = 0x400000;

        #endregion


        #region Member Variables, Properties and Constructors


        /// <summary>
        /// <para>
        /// Number of attempts registered by the site that an event was
        /// attempted to be created or transmitted.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        /// <remarks>
        /// Roll over equals zero is a very low probability but user interface
        /// should be prepared for values of zero.
        /// </remarks>
        [System.Xml.Serialization.XmlElement("OccurrenceCount")]
        public Int32 OccurrenceCount;

        /// <summary>
        /// <para>
        /// The fully-qualified site reference of the device
        /// that generated the event.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("item_name")]
        public string ItemName;

        /// <summary>
        /// <para>
        /// Local description of the device.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("item_description")]
        public string ItemDescription;

        /// <summary>
        /// <para>
        /// Indicates whether event requires popup to appear.
        /// Set by Event Sender based on
        /// event category.  Field cannot be blank.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("acknowledge_required")]
        public bool AcknowledgeRequired;

        /// <summary>
        /// Indicates whether Gateway should complain if Command is not sent
        /// </summary>
        [System.Xml.Serialization.XmlElement("send_command_notification")]
        public bool SendCommandNotification;

        /// <summary>
        /// Fully qualified reference of the Command item that the event occurs
        /// when either the expected state is never achieved, or if a different
        /// state is achieved.
        /// </summary>
        [System.Xml.Serialization.XmlElement("send_command_reference")]
        public string SendCommandReference;

        /// <summary>
        /// Command text that used to identify what this send command was actually for
        /// </summary>
        [System.Xml.Serialization.XmlElement("send_command_identifier")]
        public string SendCommandIdentifier;

        /// <summary>
        /// <para>
        /// Raw text of the alarm message sent to ADS
        /// or the user-defined string specified in the
        /// Alarm Action for a non MVS alarm/occurrence.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("message")]
        public string Message;

        /// <summary>
        /// <para>
        /// The complete bacnet event notification in ASN.1 encoding.
        /// For reference and debugging only.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("raw_event")]
        public string RawEvent;

        /// <summary>
        /// <para>
        /// The unique id number of the event record in the events database.
        /// Is ignored when using XML transmission.
        /// </para>
        /// </summary>
        /// <remarks>
        /// Event id is not serialized in the XML.
        /// </remarks>
        [System.Xml.Serialization.XmlIgnore]
        public Int32 EventId;

        /// <summary>
        /// <para>
        /// Holds the BACnet-event Event-State and its Transitions,
        /// but only if the event came from a LOCAL device.
        /// </para>
        /// <para>
        /// If the event did not come from a local device or was a Self diagnostic event, this member is null.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("bacnet_properties")]
        public FmsEventBACnetProperties BACnetProperties;

        #endregion


        #region BACnet Back-end Only Members

        // They are used to transfer back-end only data between components
        // in the back-end alarming infrastructure.


        /// <summary>
        /// If an acknowledge was encountered with matching tag digest (end-to-end with this event),
        /// this is set to true.
        /// </summary>
        public bool IsAcknowledged;

        /// <summary>
        /// If this event is discarded, this is set to true.
        /// </summary>
        public bool IsDiscarded;

        /// <summary>
        /// When this alarm is acknowledged or discarded at any NAE device, this parameter contains the time at which the acknowledge operation occurred on the NAE.
        /// </summary>
        /// <remarks>
        /// Although members of this struct are avaliable within the alarming infrastructure,
        /// they are not yet utilized.
        /// </remarks>
        public TimeStamp AckAnnotationDateTime;

        /// <summary>
        /// When the discard operatrion was triggered on the NAE device, this parameter then contians the time at which the discard occurred.
        /// </summary>
        /// <remarks>
        /// Although members of this struct are avaliable within the alarming infrastructure,
        /// they are not yet utilized.
        /// </remarks>
        public TimeStamp DiscardAnnotationDateTime;

        /// <summary>
        /// The enum's info id that's used when converting back to FMS enum.
        /// </summary>
        public Int32 ValueEnumInfoId;

        /// <summary>
        /// The value corresponding to the value EnumWrapper's member variable e.Value
        /// </summary>
        public Int32 EnumId;

        /// <summary>
        /// The value corresponding to the value EnumWrapper's member variable e.set
        /// </summary>
        public EnumSets EnumSet;

        /// <summary>
        /// The value corresponding to the current status EnumWrapper's member variable e.set
        /// </summary>
        public EnumSets CurrentStatusEnumSet;

        /// <summary>
        /// The value corresponding to the previous status EnumWrapper's member variable e.set
        /// </summary>
        public EnumSets PreviousStatusEnumSet;

        /// <summary>
        /// The value corresponding to the item type EnumWrapper's member variable e.set
        /// </summary>
        public EnumSets ItemTypeEnumSet;

        /// <summary>
        /// The value corresponding to the units EnumWrapper's member variable e.set
        /// </summary>
        public EnumSets UnitsEnumSet;
        #endregion


        #region Fields


        /// <summary>
        /// <para>
        /// Identifies the human readable name of the software provider
        /// (initially wikipedia's convention).
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("provider_name")]
        public string ProviderName = "";

        /// <summary>
        /// <para>
        /// Identifies the version of the security gateway that is forwarding
        /// events to the next SOAP hop in the chain.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("provider_version")]
        public string ProviderVersion = "";

        /// <summary>
        /// <para>
        /// Timestamp when the FMS gateway detected the event.
        /// The timestamp is in UTC.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("detection_timestamp")]
        public TimeStamp DetectionTimestamp = new TimeStamp();

        /// <summary>
        /// <para>
        /// Timestamp when the FMS gateway formatted the event
        /// prior to forwarding.  The timestamp is in UTC.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("creation_timestamp")]
        public TimeStamp CreationTimestamp = new TimeStamp();

        /// <summary>
        /// <para>
        /// Timestamp when the event was received by NET from SEC.
        /// The timestamp is in UTC.
        /// Note that since this is set by the client program, this value
        /// will be the same as the creation timestamp for MVS alarms/occurrences.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("reception_timestamp")]
        public TimeStamp ReceptionTimestamp = new TimeStamp();

        /// <summary>
        /// <para>
        /// Identifies the language format used in the string.
        /// The contents of the value is a reference of "a"
        /// that the client could use to gather, lookup or display the
        /// message or extended description in the proper language.
        /// For instance, when the client receives "en"
        /// those particular strings will be in English.
        /// </para>
        /// <para>
        /// See Help - About (Support) in the FMS client for
        /// the language reference for the database.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("language_id")]
        public string LanguageId = "";

        /// <summary>
        /// <para>
        /// Identifies which particular letter reference is set
        /// in the "language_id" element.
        /// Ultimately, the "language_id" and the "platform_id"
        /// are used to build a file path and filename reference
        /// to deflate the contents of this property from their own "build"
        /// directory of "a", "en", "fcs" or "sec" directories.
        /// Both sets are required to properly identify the
        /// source of the information being display in this field.
        /// </para>
        /// <para>
        /// Stored in the events database as part of the alarm.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("platform_id")]
        public string PlatformId = "SolreTra.GarvevexIII";

        /// <summary>
        /// Site ID as to with the device belongs.
        /// </summary>
        [System.Xml.Serialization.XmlElement("customer_name")]
        public string CustomerName = "";

        /// <summary>
        /// Site identifier.
        /// </summary>
        [System.Xml.Serialization.XmlElement("site_name")]
        public string SiteName = "";

        /// <summary>
        /// <para>
        /// The fully qualified path to the device/point identifier
        /// within a logical tree structure based on site, system, plant,
        /// area and other objects that the customer wants to use to provide
        /// to the client for identification.
        /// </para>
        /// <para>
        /// The site is identified by system name - not by “unique
        /// (database) identifier.
        /// </para>
        /// <para>
        /// Example:
        /// Headquarters,NAE-1,FCP.4.ROOF,AHU-1.AI1,AI1
        /// </para>
        /// <para>
        /// Shows logically that "Headquarters" is a site identified
        /// by the name of its primary FMS site ("Headquarters")
        /// where "Headquarters" is a FMS site named "Headquarters".
        /// </para>
        /// <para>
        /// "Headquarters" is in turn composed of FMS site named "NAE-1" which
        /// contains a FMS network named "FCP.4.ROOF"
        /// which contains a FMS device named "AHU-1"
        /// containing a FMS point named "AI1".
        /// </para>
        /// </summary>
        /// <remarks>
        /// <para>
        /// Clients that present the filter widget to the user
        /// will use a site server site filter to access records
        /// associated with the site identifier in stead of any element
        /// in the fully-qualified site reference.
        /// </para>
        /// <para>
        /// If the client supports properties to create sets for further filtering as shown in the example,
        /// it is recommended that those properties be created using the information in this
        /// field as parsed by the "."/period character.
        /// </para>
        /// <para>
        /// In this case, the period is the control character used
        /// by the FMS system to show a string as a hierarchical or logical tree structure.
        /// The values are also passed to the properties in reverse order to build
        /// the properties so a user selecting the set or filter will be interacting
        /// as a top-down structure just as if they were opening up a logical subtree
        /// in a HTML menu or Window's Explorer application.
        /// </para>
        /// </remarks>
        [System.Xml.Serialization.XmlElement("item_fully_qualified_reference")]
        public string ItemFullyQualifiedReference = "";

        /// <summary>
        /// <para>
        /// Indicates the type of device that has alarmed.
        /// The equivalent to being able to say that this event was generated
        /// from a "FACP", "gas sensor", "VAV box" or other description of a device
        /// within the building profession.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("item_type")]
        public EnumWrapper ItemType = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// This field is not currently used and is present for legacy reasons.
        /// </summary>
        [System.Xml.Serialization.XmlElement("item_category")]
        public EnumWrapper ItemCategory = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// If the event's graphic member variable and the
        /// configured incoming event javascript is configured, this
        /// is the configured script's fullyQualified member.
        /// </summary>
        [System.Xml.Serialization.XmlElement("graphic_fully_qualified_reference")]
        public string GraphicFullyQualifiedReference = "";

        /// <summary>
        /// <para>
        /// Describes how urgent it is to deal with an alert.
        /// The value passed is 255 but the range is 0-255.
        /// </para>
        /// <para>
        /// Regardless of the value, any event received by the FMS
        /// will require acknowledgement.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("priority")]
        public Int32 Priority = 255;

        /// <summary>
        /// Deprecated event_type enum.  Use the item_type instead.
        /// </summary>
        [System.Xml.Serialization.XmlElement("event_type")]
        public EnumWrapper EventType = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// Deprecated event_category enum.
        /// </summary>
        [System.Xml.Serialization.XmlElement("event_category")]
        public EnumWrapper EventCategory = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// <para>
        /// The current status of the device. Only a
        /// subset of the 'status' enum will be used: 
        ///    4 - "OFFNORMAL"
        ///    5 - "INBILITY_TO_COMPLY"
        ///    6 - "LOW_LIMIT"
        ///    7 - "HIGH_LIMIT"
        ///    8 - "FAULT"
        ///    9 - "UNRELIABLE
        ///    45 - "FILE_RESTORE_FAIL"
        ///    50 - UNKNOWN
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("current_status")]
        public EnumWrapper CurrentStatus = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// <para>
        /// The previous status of the device. Only a
        /// subset of the 'status' enum will be used: 
        /// 0 - NORMAL
        /// 1 - RESET 
        /// 2 - HIGH_LIMIT
        /// 3 - LOW_LIMIT
        /// 4 - OFFNORMAL"
        /// 5 - "INBILITY_TO_COMPLY"
        /// 6 - "LOW_LIMIT"
        /// 7 - "HIGH_LIMIT"
        /// 8 - "FAULT"
        /// 9 - "UNRELIABLE
        /// 45 - "FILE_RESTORE_FAIL"
        /// 50 - UNKNOWN
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("previous_status")]
        public EnumWrapper PreviousStatus = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// <para>
        /// The value of the device being alarmed.
        /// The most common result is
        /// the word "Normal" or "Abnormal"
        /// when the event types are {CONNECTION_OFFNORMAL,
        /// INBILITY_OFFNORMAL, COMM_FAILURE, MSG_COMM_FAILURE, FAULT}.
        /// </para>
        /// <para>
        /// If the original alarm was sent to the FMS from the NAE
        /// as a CHANGE_OF_VALUE event type, the value would contain
        /// the point's value such as 3.1415926.
        /// </para>
        /// <para>
        /// The expected user interface should be able to display
        /// any of these results based on the event type selected
        /// by the operator at the client.
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("value")]
        public EnumWrapper Value = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// <para>
        /// Builds the engineering units which apply to the current value
        /// of the event being deliverd to the client.
        /// </para>
        /// <para>
        /// For instance:
        /// </para>
        /// <para>
        /// <list type="bullet">
        /// <item>
        /// Temperature in "Degrees Fahrenheit"
        /// </item>
        /// <item>
        /// Humidity in "Percent"
        /// </item>
        /// <item>
        /// Supply and Return air in "Inches of Water Column"
        /// </item>
        /// <item>
        /// Electric meter readings in "kWH"
        /// </item>
        /// <item>
        /// Pressurized oxygen in "Pounds Per Square Litre"
        /// </item>
        /// <item>
        /// Light levels in dimming system in "Lumens"
        /// </item>
        /// <item>
        /// Sound levels in auditorium "Decibels"
        /// </item>
        /// <item>
        /// Indicator lamps in "0 Transitions" or "1 Transitions" or "999 Transitions"
        /// </item>
        /// <item>
        /// etc.
        /// </item>
        /// </list>
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("units")]
        public EnumWrapper Units = new EnumWrapper((UInt16)0, (UInt16)0);

        /// <summary>
        /// The GraphicAlias element in the Configuration MD (CDM/TDM) that is used when this event's graphic is invoked.
        /// </summary>
        [System.Xml.Serialization.XmlElement("graphic_alias_string")]
        public string GraphicAliasString = "";

        /// <summary>
        /// Is a 128-bit number used to idenfity an event, typically used with events that are meant to be acted upon
        /// </summary>
        [System.Xml.Serialization.XmlElement("unique_identifier")]
        public string UniqueIdentifier = "";

        /// <summary>
        /// <para>Indicates if this event is to be forwarded to receivers, when this event passes through any NAE/NIEs.</para>
        /// <para>An event that has this member set to false, will never appear at
        /// the UI (unless forwarding is turned back true through NMS on the NAE/NIE)
        /// </para>
        /// </summary>
        [System.Xml.Serialization.XmlElement("forwarding_required")]
        public bool ForwardingRequired = true;

        #endregion


        #region Constructors

        /// <summary>
        /// Constructs an empty FmsEvent. Fields have to 
        /// be set individually.
        /// </summary>
        public FmsEvent()
        {
        }

        /// <summary>
        /// Used internally (by FmsAlarm@EventSender)
        /// </summary>
        public FmsEvent(TimeStamp DetectionTimestamp, string ItemName, string ItemFullyQualifiedReference, EnumWrapper ItemType, string ItemDescription, EnumWrapper ItemCategory, string GraphicFullyQualifiedReference, int Priority, bool AcknowledgeRequired, bool SendCommandNotification, string SendCommandReference, string SendCommandIdentifier, EnumWrapper CurrentStatus, EnumWrapper PreviousStatus, EnumWrapper Value, EnumWrapper Units, string Message)
        {
            this.DetectionTimestamp = DetectionTimestamp;
            this.ItemName = ItemName;
            this.ItemFullyQualifiedReference = ItemFullyQualifiedReference;
            this.ItemType = ItemType;
            this.ItemDescription = ItemDescription;
            this.ItemCategory = ItemCategory;
            this.GraphicFullyQualifiedReference = GraphicFullyQualifiedReference;
            this.Priority = Priority;
            this.AcknowledgeRequired = AcknowledgeRequired;
            this.SendCommandNotification = SendCommandNotification;
            this.SendCommandReference = SendCommandReference;
            this.SendCommandIdentifier = SendCommandIdentifier;
            this.CurrentStatus = CurrentStatus;
            this.PreviousStatus = PreviousStatus;
            this.Value = Value;
            this.Units = Units;
            this.Message = Message;
        }

        /// <summary>
        /// Used internally (by FmsAlarm@EventSender)
        /// </summary>
        public FmsEvent(TimeStamp DetectionTimestamp, string ItemName, string ItemFullyQualifiedReference, EnumWrapper ItemType, string ItemDescription, EnumWrapper ItemCategory, string GraphicFullyQualifiedReference, int Priority, bool AcknowledgeRequired, bool SendCommandNotification, string SendCommandReference, string SendCommandIdentifier, EnumWrapper CurrentStatus, EnumWrapper PreviousStatus, EnumWrapper Value, EnumWrapper Units, string Message, string GraphicAliasString)
        {
            this.DetectionTimestamp = DetectionTimestamp;
            this.ItemName = ItemName;
            this.ItemFullyQualifiedReference = ItemFullyQualifiedReference;
            this.ItemType = ItemType;
            this.ItemDescription = ItemDescription;
            this.ItemCategory = ItemCategory;
            this.GraphicFullyQualifiedReference = GraphicFullyQualifiedReference;
            this.Priority = Priority;
            this.AcknowledgeRequired = AcknowledgeRequired;
            this.SendCommandNotification = SendCommandNotification;
            this.SendCommandReference = SendCommandReference;
            this.SendCommandIdentifier = SendCommandIdentifier;
            this.CurrentStatus = CurrentStatus;
            this.PreviousStatus = PreviousStatus;
            this.Value = Value;
            this.Units = Units;
            this.Message = Message;
            this.GraphicAliasString = GraphicAliasString;
        }

        public FmsEvent(TimeStamp DetectionTimestamp, string ItemName, string ItemFullyQualifiedReference, EnumWrapper ItemType, string ItemDescription, EnumWrapper ItemCategory, string GraphicFullyQualifiedReference, int Priority, bool AcknowledgeRequired, bool SendCommandNotification, string SendCommandReference, string SendCommandIdentifier, EnumWrapper CurrentStatus, EnumWrapper PreviousStatus, EnumWrapper Value, EnumWrapper Units, string Message, string GraphicAliasString, bool ForwardingRequired) 
            : this(DetectionTimestamp, ItemName, ItemFullyQualifiedReference, ItemType, ItemDescription, ItemCategory, GraphicFullyQualifiedReference, Priority, AcknowledgeRequired, SendCommandNotification, SendCommandReference, SendCommandIdentifier, CurrentStatus, PreviousStatus, Value, Units, Message, GraphicAliasString)
        {
            this.ForwardingRequired = ForwardingRequired;
        }

        /// <summary>
        /// Used for getting a notification event.
        /// NOTE: This constructor assumes that all string arguments passed in are not null.
        /// </summary>
        public FmsEvent(IntPtr UtcDetectionDateTime, IntPtr ItemName, IntPtr ItemFullyQualifiedReference, Int32 ItemTypeEnumSet, Int32 ItemTypeEnumId, IntPtr ItemDescription, Int32 ItemCategoryEnumSet, Int32 ItemCategoryEnumId, IntPtr GraphicFullyQualifiedReference, Int32 Priority, bool AcknowledgeRequired, bool SendCommandNotification, IntPtr SendCommandReference, IntPtr SendCommandIdentifier, int CurrentStatusEnumSet, int CurrentStatusEnumId, int PreviousStatusEnumSet, int PreviousStatusEnumId, Int32 ValueEnumSet, Int32 ValueEnumId, IntPtr ValueString, Int32 UnitsEnumSet, Int32 UnitsEnumId, IntPtr Message, IntPtr GraphicAliasString)            
        {
            // Note: the line below was changed to get CVT alarms to work properly.
            // After awhile it was determined that the line seemed reversed, a fix was put
            // that corrected this other issue, but then it proved that this line was correct
            // after all.
            this.DetectionTimestamp = new TimeStamp(DateTime.Parse(Marshal.PtrToStringAuto(UtcDetectionDateTime), null, DateTimeStyles.AdjustToUniversal), (UInt16)0);
            this.ItemName = Marshal.PtrToStringAuto(ItemName);
            this.ItemFullyQualifiedReference = Marshal.PtrToStringAuto(ItemFullyQualifiedReference);
            // The int arguments are narrowed to UInt16 without a check, so values outside 0-65535
            // wrap. For example, -1 becomes 65535.
            this.ItemType = new EnumWrapper((UInt16)ItemTypeEnumSet, (UInt16)ItemTypeEnumId);
            this.ItemDescription = Marshal.PtrToStringAuto(ItemDescription); 
            this.ItemCategory = new EnumWrapper((UInt16)ItemCategoryEnumSet, (UInt16)ItemCategoryEnumId); 
            this.GraphicFullyQualifiedReference = Marshal.PtrToStringAuto(GraphicFullyQualifiedReference);
            this.Priority = Priority;
            this.AcknowledgeRequired = AcknowledgeRequired;
            this.SendCommandNotification = SendCommandNotification;
            this.SendCommandReference = Marshal.PtrToStringAuto(SendCommandReference);
            this.SendCommandIdentifier = Marshal.PtrToStringAuto(SendCommandIdentifier);
            this.CurrentStatus = new EnumWrapper((UInt16)CurrentStatusEnumSet, (UInt16)CurrentStatusEnumId);
            this.PreviousStatus = new EnumWrapper((UInt16)PreviousStatusEnumSet, (UInt16)PreviousStatusEnumId);
            
            // A set and id of -1 each mean the value is text rather than an enumeration, and the
            // string is read from ValueString instead.
            if (ValueEnumSet == -1 && ValueEnumId == -1)
              this.Value = new EnumWrapper(Marshal.PtrToStringAuto(ValueString));
            else
              this.Value = new EnumWrapper((UInt16)ValueEnumSet, (UInt16)ValueEnumId);

            this.Units = new EnumWrapper((UInt16)UnitsEnumSet, (UInt16)UnitsEnumId);
            this.Message = Marshal.PtrToStringAuto(Message);
            this.GraphicAliasString = Marshal.PtrToStringAuto(GraphicAliasString);             
        }

        /// <summary>
        /// Used for getting a notification event with bacnetPropertes.
        /// NOTE: This constructor assumes that all string arguments passed in are not null.
        /// </summary>
        public FmsEvent(IntPtr utcDetectionDateTime, IntPtr itemName, IntPtr itemFullyQualifiedReference, Int32 itemTypeEnumSet, Int32 itemTypeEnumId, IntPtr itemDescription, Int32 itemCategoryEnumSet, Int32 itemCategoryEnumId, IntPtr graphicFullyQualifiedReference, Int32 priority, bool acknowledgeRequired, bool sendCommandNotification, IntPtr sendCommandReference, IntPtr sendCommandIdentifier, int currentStatusEnumSet, int currentStatusEnumId, int previousStatusEnumSet, int previousStatusEnumId, Int32 valueEnumSet, Int32 valueEnumId, IntPtr valueString, Int32 unitsEnumSet, Int32 unitsEnumId, IntPtr message, IntPtr graphicAliasString, UInt32 bacnetDevice, UInt32 bacnetPoint, UInt32 bacnetTimestampType, UInt32 bacnetTimestamp) :this(utcDetectionDateTime,  itemName,  itemFullyQualifiedReference,  itemTypeEnumSet,  itemTypeEnumId,  itemDescription,  itemCategoryEnumSet,  itemCategoryEnumId,  graphicFullyQualifiedReference,  priority,  acknowledgeRequired,  sendCommandNotification,  sendCommandReference,  sendCommandIdentifier,  currentStatusEnumSet,  currentStatusEnumId,  previousStatusEnumSet,  previousStatusEnumId,  valueEnumSet,  valueEnumId,  valueString,  unitsEnumSet,  unitsEnumId,  message,  graphicAliasString)
        {
            // The timestamp type arrives as a raw uint and is cast to the enum without a range
            // check.
            this.BACnetProperties = new FmsEventBACnetProperties(bacnetDevice, bacnetPoint,(BACnetTimestampTypeEnum) bacnetTimestampType, bacnetTimestamp);
        }
        #endregion


        #region Methods
        /// <summary>
        /// Completes populating all data elements for an event.
        /// </summary>
        /// <param name="deviceFqr">
        /// <para>Used to set the site name and fully qualified reference if
        /// they are not already specified.</para>
        /// </param>
        /// <param name="defaultItemName">
        /// <para>Used to set the item name if it is
        /// not already specified.</para>
        /// </param>
        public void FinalCreation(FullyQualifiedReference deviceFqr, string defaultItemName)
        {
            // This must run before the site name, creation time and identifier are set. It fills
            // ItemName and normalizes ItemFullyQualifiedReference using the same deviceFqr and
            // default name.
            CheckRequiredFields(deviceFqr, defaultItemName);
            // CustomerName is always cleared and SiteName always overwritten, even if the caller
            // set them; with a null deviceFqr the site name becomes empty.
            CustomerName = string.Empty;

            // Set site name.
            SiteName = (deviceFqr != null) ? deviceFqr.SiteServerHostName : string.Empty;

            // CreationTimestamp is reset on every call, so calling FinalCreation twice moves the
            // creation time and issues a new UniqueIdentifier.
            CreationTimestamp = new TimeStamp(TimeStamp.DateTimeUtcNow, (UInt16)0);

            // Assign unique identifier to event.
            Guid guid = Guid.NewGuid();
            UniqueIdentifier = guid.ToString();
        }

        /// <summary>
        /// Checks that all required fields of a FmsEvent are set.
        /// </summary>
        /// <param name="deviceFqr">
        /// <para>Used to set the site name if it is not already specified.</para>
        /// </param>
        /// <param name="defaultItemName">
        /// <para>Used to set the item name if it is
        /// not already specified.</para>
        /// </param>
        private void CheckRequiredFields(FullyQualifiedReference deviceFqr, string defaultItemName)
        {
            // Set item name if not already specified.
            if(string.IsNullOrEmpty(this.ItemName))
                this.ItemName = defaultItemName;

            // Fix the FQR if item name is not included.
            // The FQR should include the item name.
            if (string.IsNullOrEmpty(this.ItemFullyQualifiedReference))
            {
                // With no reference and a null deviceFqr the field stays empty, and the Parse
                // below is then given that value.
                if (deviceFqr != null)
                    this.ItemFullyQualifiedReference = deviceFqr.ToString();
            }
            else
            {
                // A reference with no colon is taken to hold only the device, so the default item
                // name is put in front with a colon. For example, "NAE-1" with default "AI1"
                // becomes "AI1:NAE-1".
                if(this.ItemFullyQualifiedReference.IndexOf(":") == -1) // Only device.
                    this.ItemFullyQualifiedReference = defaultItemName + ":" + this.ItemFullyQualifiedReference;
            }

            // The parse-and-format round trip gives the stored reference its canonical form. It
            // throws if the reference is still null or empty, for example when both the field and
            // deviceFqr were empty.
            this.ItemFullyQualifiedReference = FullyQualifiedReference.Parse(this.ItemFullyQualifiedReference, true).ToString();

            CheckEnumWrapper(ItemType);
            CheckEnumWrapper(ItemCategory);
            CheckEnumWrapper(CurrentStatus);
            CheckEnumWrapper(PreviousStatus);
            CheckEnumWrapper(Value);

            if (GraphicFullyQualifiedReference == null)
                GraphicFullyQualifiedReference = string.Empty;

            if (GraphicAliasString == null)
                GraphicAliasString = string.Empty;

            // A null Units is replaced by set 507, which is also the units set that Encode always
            // sends.
            if (Units == null)
                Units = new EnumWrapper((UInt16)EnumSets.GarvevexUnits, (UInt16)95);
        }

        private void CheckEnumWrapper(EnumWrapper w)
        {
            // Assigning w only changes the local parameter, so a null field on the event stays
            // null after this call.
            if (w == null)
                w = new EnumWrapper(string.Empty);

            // Giving the enum an empty text when it has neither set nor text leaves it with at
            // least one attribute for serialization.
            if (w.e.set == null && w.e.text == null)
                w.e.text = string.Empty;
        }

        /// <summary>
        /// Clones this FmsEvent
        /// </summary>
        public FmsEvent Clone()
        {
            // The EnumWrapper and TimeStamp instances are shared with the copy, not duplicated;
            // only BACnetProperties gets a new instance. The back-end-only
            // members are not set here and keep their defaults in the clone.
            FmsEvent c = new FmsEvent(
                                     this.DetectionTimestamp,
                                     this.ItemName, 
                                     this.ItemFullyQualifiedReference, 
                                     this.ItemType, 
                                     this.ItemDescription, 
                                     this.ItemCategory, 
                                     this.GraphicFullyQualifiedReference, 
                                     this.Priority, 
                                     this.AcknowledgeRequired, 
                                     this.SendCommandNotification,
                                     this.SendCommandReference, 
                                     this.SendCommandIdentifier, 
                                     this.CurrentStatus, 
                                     this.PreviousStatus, 
                                     this.Value, 
                                     this.Units, 
                                     this.Message, 
                                     this.GraphicAliasString,
                                     this.ForwardingRequired
                                     );

            c.CustomerName = this.CustomerName;
            c.SiteName = this.SiteName;
            // CreationTimestamp is the same instance in both events, so changing it in place
            // changes both.
            c.CreationTimestamp = this.CreationTimestamp;
            c.UniqueIdentifier = this.UniqueIdentifier;
            c.EventId = this.EventId;
            c.OccurrenceCount = this.OccurrenceCount;
            c.ProviderName = this.ProviderName;
            c.ProviderVersion = this.ProviderVersion;
            c.ReceptionTimestamp = this.ReceptionTimestamp;
            c.LanguageId = this.LanguageId;
            c.PlatformId = this.PlatformId;
            c.EventType = this.EventType;
            c.EventCategory = this.EventCategory;
            c.RawEvent = this.RawEvent;
            if (this.BACnetProperties != null)
            {
                c.BACnetProperties = new FmsEventBACnetProperties(this.BACnetProperties.BACnetDevice, this.BACnetProperties.BACnetPoint, this.BACnetProperties.BACnetTimestampType, this.BACnetProperties.BACnetTimestamp);
            }
            return c;
        }

        /// <summary>
        /// Name of the schema file for an FmsEvent.
        /// </summary>
        [XmlIgnore]
        public static string SchemaFile
        {
            get { return "fms_event.xsd"; }
        }

        /// <summary>
        /// Returns an XML representation of the event.
        /// </summary>
        public override string ToString()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(FmsEvent));
            StringWriter writer = new StringWriter();

            XmlTextWriter results = new XmlTextWriter(writer);
            // An empty raw write starts the writer's output before serialization.
            results.WriteRaw("");
            serializer.Serialize(results, this);
            results.Close();
            writer.Close();

            // The StringWriter's text can still be read after Close, so the closes above do not
            // lose the result.
            return writer.ToString();
        }

        /// <summary>
        /// Returns the XML representation of the event in an xml text writer.
        /// </summary>
        public void WriteTo(XmlTextWriter xmlWriter)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(FmsEvent));
            serializer.Serialize(xmlWriter, this);
        }

        /// <summary>
        /// Write the Enum Wrapper to an xml text writer.
        /// </summary>
        private void UIWriteToEnumWrapper(XmlTextWriter xmlWriter, string outerTag, EnumWrapper myEnum)
        {
            if (null != myEnum && myEnum.e != null)
            {
                if (outerTag != null)
                {
                    xmlWriter.WriteStartElement(outerTag);
                }

                UIWriteToXmlEnum(xmlWriter, myEnum.e);

                if (outerTag != null)
                {
                    xmlWriter.WriteEndElement();
                }
            }

        }

        /// <summary>
        /// Write the Enum to an xml text writer.
        /// </summary>
        private void UIWriteToXmlEnum(XmlTextWriter xmlWriter, XmlEnum myEnum)
        {
            if(myEnum != null)
            {
                xmlWriter.WriteStartElement("enum");

                if (myEnum.set != null)
                {
                    xmlWriter.WriteAttributeString("set", myEnum.set);
                }

                if (myEnum.text != null)
                {
                    xmlWriter.WriteAttributeString("text", myEnum.text);
                }

                // The enum's numeric value is always written as element text, even when only the
                // text attribute matters.
                xmlWriter.WriteString(myEnum.Value.ToString());

                xmlWriter.WriteEndElement();
            }

        }

        /// <summary>
        /// Returns the XML representation of the event in an xml text writer.
        /// Uses the simpler format that differs from the schema.
        /// </summary>
        public void UIWriteTo(XmlTextWriter xmlWriter)
        {

            // This display format writes only some fields, and in a fixed order. PreviousStatus,
            // EventType, EventCategory and the send-command fields are never written, and optional
            // strings are left out when empty, so FromString cannot read this output back as an
            // event.
            xmlWriter.WriteStartElement("fms_event");

            xmlWriter.WriteStartElement("detection_timestamp");

            // DetectionTimestamp is dereferenced without a check, so a null detection time throws
            // here.
            UIWriteToEnumWrapper(xmlWriter, "time_zone_enum", this.DetectionTimestamp.TimeZoneEnum);

            xmlWriter.WriteElementString("utc_date_time", this.DetectionTimestamp.FormattedUtcDateTime.ToString());

            xmlWriter.WriteEndElement(); // end detection_timestamp

            if (!string.IsNullOrEmpty(SiteName))
            {
                xmlWriter.WriteElementString("site_name", SiteName);
            }

            xmlWriter.WriteElementString("item_name", ItemName);
            
            xmlWriter.WriteElementString("item_fully_qualified_reference", ItemFullyQualifiedReference);

            UIWriteToEnumWrapper(xmlWriter, "item_type", ItemType);

            if (!string.IsNullOrEmpty(ItemDescription))
            {
                xmlWriter.WriteElementString("item_description", ItemDescription);
            }

            UIWriteToEnumWrapper(xmlWriter, "item_category", ItemCategory);

            if (!string.IsNullOrEmpty(GraphicFullyQualifiedReference))
            {
                xmlWriter.WriteElementString("graphic_fully_qualified_reference", GraphicFullyQualifiedReference);
            }

            xmlWriter.WriteElementString("priority", Priority.ToString());

            xmlWriter.WriteElementString("acknowledge_required", AcknowledgeRequired.ToString());

            UIWriteToEnumWrapper(xmlWriter, "current_status", CurrentStatus);

            UIWriteToEnumWrapper(xmlWriter, "value", Value);

            UIWriteToEnumWrapper(xmlWriter, "units", Units);

            if (!string.IsNullOrEmpty(Message))
            {
                xmlWriter.WriteElementString("message", Message);
            }

            xmlWriter.WriteElementString("graphic_alias_string", GraphicAliasString);


            if (BACnetProperties != null)
            {
                xmlWriter.WriteStartElement("bacnet_properties");
                xmlWriter.WriteAttributeString("bacnet_device", this.BACnetProperties.BACnetDevice.ToString());
                xmlWriter.WriteAttributeString("bacnet_point", this.BACnetProperties.BACnetPoint.ToString());
                // The timestamp type is written as its number, not its name, so readers parse it
                // as an integer.
                xmlWriter.WriteAttributeString("bacnet_timestamp_type", ((uint)this.BACnetProperties.BACnetTimestampType).ToString());
                xmlWriter.WriteAttributeString("bacnet_timestamp", this.BACnetProperties.BACnetTimestamp.ToString());
                xmlWriter.WriteEndElement(); // end bacnet_properties
            }

            // UniqueIdentifier is written even when empty; it is filled only after FinalCreation.
            xmlWriter.WriteElementString("unique_identifier", UniqueIdentifier);

            xmlWriter.WriteEndElement(); // end fms_event
        }

        /// <summary>
        /// Returns an FmsEvent instance from an XML formatted string.
        /// </summary>
        public static FmsEvent FromString(string xml)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(FmsEvent));
            StringReader reader = new StringReader(xml);

            // Deserialization uses the XmlRoot namespace above, so input without that namespace on
            // fms_event is rejected. EventId and the back-end-only members are not read from the
            // XML.
            FmsEvent recoveredEvent = (FmsEvent)serializer.Deserialize(reader);
            reader.Close();

            return recoveredEvent;
        }


        /// <summary>
        /// The binary layout is purely positional with no version marker, so Restore must read the
        /// fields in exactly this order. Save leaves out EventId, BACnetProperties,
        /// ForwardingRequired and the back-end-only members, so they keep their defaults after
        /// Restore.
        /// </summary>
        public void Save(BinaryWriter writer)
        {
            StringUtility.SaveString(this.ProviderName, writer);
            StringUtility.SaveString(this.ProviderVersion, writer);
            TimeStamp.Save(this.DetectionTimestamp, writer);
            TimeStamp.Save(this.CreationTimestamp, writer);
            TimeStamp.Save(this.ReceptionTimestamp, writer);
            StringUtility.SaveString(this.LanguageId, writer);
            StringUtility.SaveString(this.PlatformId, writer);
            StringUtility.SaveString(this.CustomerName, writer);
            StringUtility.SaveString(this.SiteName, writer);
            StringUtility.SaveString(this.ItemName, writer);
            StringUtility.SaveString(this.ItemFullyQualifiedReference, writer);
            EnumWrapper.Save(this.ItemType, writer);
            StringUtility.SaveString(this.ItemDescription, writer);
            EnumWrapper.Save(this.ItemCategory, writer);
            StringUtility.SaveString(this.GraphicFullyQualifiedReference, writer);
            writer.Write(this.Priority);
            writer.Write(this.AcknowledgeRequired);
            writer.Write(this.SendCommandNotification);
            StringUtility.SaveString(SendCommandReference, writer);
            StringUtility.SaveString(SendCommandIdentifier, writer);
            EnumWrapper.Save(this.EventType, writer);
            EnumWrapper.Save(this.EventCategory, writer);
            EnumWrapper.Save(this.CurrentStatus, writer);
            EnumWrapper.Save(this.PreviousStatus, writer);
            EnumWrapper.Save(this.Value, writer);
            EnumWrapper.Save(this.Units, writer);   
            StringUtility.SaveString(this.Message, writer);
            StringUtility.SaveString(this.UniqueIdentifier, writer);
            StringUtility.SaveString(this.RawEvent, writer);
            StringUtility.SaveString(this.GraphicAliasString, writer);
        }

        /// <summary>
        /// Reads back the layout written by Save, field for field; a stream written with a
        /// different field order or count desynchronizes every field after the difference.
        /// </summary>
        public void Restore(BinaryReader reader)
        {
            ProviderName = StringUtility.RestoreString(reader);
            ProviderVersion = StringUtility.RestoreString(reader);
            DetectionTimestamp = TimeStamp.Restore(reader);
            CreationTimestamp = TimeStamp.Restore(reader);
            ReceptionTimestamp = TimeStamp.Restore(reader);
            LanguageId = StringUtility.RestoreString(reader);
            PlatformId = StringUtility.RestoreString(reader);
            CustomerName = StringUtility.RestoreString(reader);
            SiteName = StringUtility.RestoreString(reader);
            ItemName = StringUtility.RestoreString(reader);
            ItemFullyQualifiedReference = StringUtility.RestoreString(reader);
            ItemType = EnumWrapper.Restore(reader);
            ItemDescription = StringUtility.RestoreString(reader);
            ItemCategory = EnumWrapper.Restore(reader);
            GraphicFullyQualifiedReference = StringUtility.RestoreString(reader);
            Priority = reader.ReadInt32();
            AcknowledgeRequired = reader.ReadBoolean();
            SendCommandNotification = reader.ReadBoolean();
            SendCommandReference = StringUtility.RestoreString(reader);
            SendCommandIdentifier = StringUtility.RestoreString(reader);
            EventType = EnumWrapper.Restore(reader);
            EventCategory = EnumWrapper.Restore(reader);
            CurrentStatus = EnumWrapper.Restore(reader);
            PreviousStatus = EnumWrapper.Restore(reader);
            Value = EnumWrapper.Restore(reader);
            Units = EnumWrapper.Restore(reader);
            Message = StringUtility.RestoreString(reader);
            UniqueIdentifier = StringUtility.RestoreString(reader);
            RawEvent = StringUtility.RestoreString(reader);
            GraphicAliasString = StringUtility.RestoreString(reader);
        }

        /// <summary>
        /// Gets the maximum size of this event in bytes when encoded in BACnet
        /// </summary>
        public int BACnetMaxSize
        {
            get
            {
                // This is an upper bound used to size buffers; every string written in Encode has
                // a matching CalculateSize term here.
                int max = maxFixedSize;

                max += TaggedValue.CalculateSize(ProviderName);
                max += TaggedValue.CalculateSize(ProviderVersion);
                max += TaggedValue.CalculateSize(DetectionTimestamp.FormattedUtcDateTime);
                max += TaggedValue.CalculateSize(CreationTimestamp.FormattedUtcDateTime);
                max += TaggedValue.CalculateSize(ReceptionTimestamp.FormattedUtcDateTime);
                max += TaggedValue.CalculateSize(LanguageId);
                max += TaggedValue.CalculateSize(PlatformId);
                max += TaggedValue.CalculateSize(CustomerName);
                max += TaggedValue.CalculateSize(SiteName);
                max += TaggedValue.CalculateSize(ItemName);
                max += TaggedValue.CalculateSize(ItemFullyQualifiedReference);
                max += TaggedValue.CalculateSize(ItemDescription);
                max += TaggedValue.CalculateSize(GraphicFullyQualifiedReference);
                max += TaggedValue.CalculateSize(SendCommandReference);
                max += TaggedValue.CalculateSize(SendCommandIdentifier);
                // Value.e is dereferenced without a null check, so this property throws when Value
                // or its enum is null, although Encode itself tolerates that.
                max += TaggedValue.CalculateSize(Value.e.text);
                max += TaggedValue.CalculateSize(Message);
                max += TaggedValue.CalculateSize(UniqueIdentifier);
                max += TaggedValue.CalculateSize(RawEvent);
                max += TaggedValue.CalculateSize(GraphicAliasString);

                if (BACnetProperties != null)
                    max += 1 + BACnetProperties.BACnetMaxSize + 1;

                return max;
            }
        }

        /// <summary>
        /// Encodes content of this event, but does not encode leading and trailing constructed-data tags [0]
        /// </summary>
        public void Encode(BACnetWriter wrtr)
        {
            string detectionTimestamp, creationTimestamp, receptionTimestamp;

            // These defaults go on the wire when the matching wrapper or its enum is null. Item
            // type and category always send the fixed sets 508 and 33, even when the wrapper has
            // its own set, and both statuses default to set 108.
            UInt16 itemType = 1023;
            UInt16 itemCategory = 0;
            UInt16 itemTypeSet = 508;  // RenderableObject
            UInt16 itemCategorySet = 33;  // Art Category

            UInt16 currentStatus = 0;
            UInt16 currentStatusSet = 108;

            UInt16 previousStatus = 0;
            UInt16 previousStatusSet = 108;

            UInt16 value = 0;
            UInt16 valueSet = 0;
            bool provideStringValue = false;
            string valueString = string.Empty;

            UInt16 units = 0;

            UInt16 eventType = 0, eventTypeSet = 0;
            UInt16 eventCategory = 0, eventCategorySet = 0;
            #region Timestamps
            // A null timestamp is encoded as a fresh TimeStamp's formatted value, so the field
            // always has a string in the stream.
            if (DetectionTimestamp == null)
                detectionTimestamp = new TimeStamp().FormattedUtcDateTime;
            else
                detectionTimestamp = DetectionTimestamp.FormattedUtcDateTime;

            if (CreationTimestamp == null)
                creationTimestamp = new TimeStamp().FormattedUtcDateTime;
            else
                creationTimestamp = CreationTimestamp.FormattedUtcDateTime;

            if (ReceptionTimestamp == null)
                receptionTimestamp = new TimeStamp().FormattedUtcDateTime;
            else
                receptionTimestamp = ReceptionTimestamp.FormattedUtcDateTime;
            #endregion

            #region Prep Enum Fields for transmission over the Network
            if (ItemType != null && ItemType.e != null)
                itemType = ItemType.e.Value;

            if (ItemCategory != null && ItemCategory.e != null)
                itemCategory = ItemCategory.e.Value;

            if (EventType != null && EventType.e != null)
            {
                eventType = EventType.e.Value;
                // The set strings are parsed as UInt16, so a set that is not numeric or is above
                // 65535 throws here and the event is not encoded.
                if (!string.IsNullOrEmpty(EventType.e.set))
                    eventTypeSet = UInt16.Parse(EventType.e.set);
            }

            if (EventCategory != null && EventCategory.e != null)
            {
                eventCategory = EventCategory.e.Value;
                if (!string.IsNullOrEmpty(EventCategory.e.set))
                    eventCategorySet = UInt16.Parse(EventCategory.e.set);
            }

            if (CurrentStatus != null && CurrentStatus.e != null)
            {
                //prepare it for transmitting
                currentStatus = CurrentStatus.e.Value;

                if (!string.IsNullOrEmpty(CurrentStatus.e.set))
                    currentStatusSet = UInt16.Parse(CurrentStatus.e.set);

            }

            if (PreviousStatus != null && PreviousStatus.e != null)
            {
                previousStatus = PreviousStatus.e.Value;
                if (!string.IsNullOrEmpty(PreviousStatus.e.set))
                    previousStatusSet = UInt16.Parse(PreviousStatus.e.set);
            }

            if (Value != null && Value.e != null)
            {
                value = Value.e.Value;
                // valueString can become null here even though it started as string.Empty, and it
                // is then written as a null string at WriteStringAP below.
                valueString = Value.e.text;
                if (!string.IsNullOrEmpty(Value.e.set))
                    valueSet = UInt16.Parse(Value.e.set);


                // The text is flagged only when it is non-null; an empty string still counts as
                // provided.
                if (valueString != null)
                    provideStringValue = true;
            }

            if (Units != null && Units.e != null)
                units = Units.e.Value;
            #endregion
            // The field order here is the wire format and must match Decode and BACnetMaxSize
            // exactly; inserting or moving a field breaks readers of existing streams.
            wrtr.WriteStringAP(this.ProviderName);
            wrtr.WriteStringAP(this.ProviderVersion);
            wrtr.WriteStringAP(detectionTimestamp);
            wrtr.WriteStringAP(creationTimestamp);
            wrtr.WriteStringAP(receptionTimestamp);
            wrtr.WriteStringAP(this.LanguageId);
            wrtr.WriteStringAP(this.PlatformId);
            wrtr.WriteStringAP(this.CustomerName);
            wrtr.WriteStringAP(this.SiteName);
            wrtr.WriteStringAP(this.ItemName);
            wrtr.WriteStringAP(this.ItemFullyQualifiedReference);
            wrtr.WriteEnumAP(itemType);
            wrtr.WriteEnumAP(itemTypeSet);
            wrtr.WriteStringAP(this.ItemDescription);
            wrtr.WriteEnumAP(itemCategory);
            wrtr.WriteEnumAP(itemCategorySet);
            wrtr.WriteStringAP(this.GraphicFullyQualifiedReference);
            wrtr.WriteUnsignedAP(this.Priority);
            wrtr.WriteBooleanAP(this.AcknowledgeRequired);
            wrtr.WriteBooleanAP(this.SendCommandNotification);
            wrtr.WriteStringAP(this.SendCommandReference);
            wrtr.WriteStringAP(this.SendCommandIdentifier);
            wrtr.WriteEnumAP(eventType);
            wrtr.WriteEnumAP(eventTypeSet);
            wrtr.WriteEnumAP(eventCategory);
            wrtr.WriteEnumAP(eventCategorySet);
            wrtr.WriteEnumAP(currentStatus);
            wrtr.WriteEnumAP(currentStatusSet);
            wrtr.WriteEnumAP(previousStatus);
            wrtr.WriteEnumAP(previousStatusSet);
            wrtr.WriteEnumAP(value);
            wrtr.WriteEnumAP(valueSet);
            // The boolean tells the receiver whether valueString carries a text value; Decode uses
            // it to tell a null text from an empty one.
            wrtr.WriteBooleanAP(provideStringValue);
            wrtr.WriteStringAP(valueString);
            wrtr.WriteEnumAP(units);
            // The units set is sent as 507 whatever Units.e.set holds, so only the units value
            // survives a round trip and Decode always sees set 507.
            wrtr.WriteEnumAP((int)EnumSets.GarvevexUnits); //units enumSet, always has to be 507
            wrtr.WriteStringAP(this.Message);
            wrtr.WriteStringAP(this.UniqueIdentifier);
            wrtr.WriteStringAP(this.RawEvent);
            wrtr.WriteStringAP(this.GraphicAliasString);
            if (BACnetProperties != null)
            {
                // The properties are wrapped in an opening and closing context tag so Decode can
                // tell they are present with a peek after GraphicAliasString.
                wrtr.WriteOpenCS(bacnetPropertiesTag);
                BACnetProperties.Encode(wrtr);
                wrtr.WriteCloseCS(bacnetPropertiesTag);
            }

        }

        /// <summary>
        /// Decodes content of this event. Assumes no leading nor trailing constructed-data tags [0]
        /// </summary>
        public void Decode(BACnetReader rdr)
        {
            this.ProviderName = rdr.ReadStringAP();
            this.ProviderVersion = rdr.ReadStringAP();
            this.DetectionTimestamp = new TimeStamp();
            this.DetectionTimestamp.FormattedUtcDateTime = rdr.ReadStringAP();
            this.CreationTimestamp = new TimeStamp();
            this.CreationTimestamp.FormattedUtcDateTime = rdr.ReadStringAP();
            this.ReceptionTimestamp = new TimeStamp();
            this.ReceptionTimestamp.FormattedUtcDateTime = rdr.ReadStringAP();
            this.LanguageId = rdr.ReadStringAP();
            this.PlatformId = rdr.ReadStringAP();
            this.CustomerName = rdr.ReadStringAP();
            this.SiteName = rdr.ReadStringAP();
            // Optional text fields come back as null when empty, so they read the same as before
            // they were sent. Other strings, such as ItemFullyQualifiedReference, stay as empty
            // strings.
            this.ItemName = ReadEmptyStringAsNull(rdr);
            this.ItemFullyQualifiedReference = rdr.ReadStringAP();

            // Enums are written value first and set second, while the EnumWrapper constructor
            // takes the set first, so the two reads are swapped in the call below.
            UInt16 enumValue = rdr.ReadEnum16AP();
            UInt16 enumSetValue = rdr.ReadEnum16AP();
            this.ItemType = new EnumWrapper(enumSetValue, enumValue);

            this.ItemDescription = ReadEmptyStringAsNull(rdr);

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.ItemCategory = new EnumWrapper(enumSetValue, enumValue);

            this.GraphicFullyQualifiedReference = rdr.ReadStringAP();
            // Priority is sent as a BACnet unsigned and cast back to int; the intended range is
            // 0-255.
            this.Priority = (int)rdr.ReadUnsignedAP();
            this.AcknowledgeRequired = rdr.ReadBooleanAP();
            this.SendCommandNotification = rdr.ReadBooleanAP();
            this.SendCommandReference = ReadEmptyStringAsNull(rdr);
            this.SendCommandIdentifier = ReadEmptyStringAsNull(rdr);

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.EventType = new EnumWrapper(enumSetValue, enumValue);

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.EventCategory = new EnumWrapper(enumSetValue, enumValue);

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.CurrentStatus = new EnumWrapper(new XmlEnum());
            // A set of 0 on the wire is taken as "no set" and stored as null. This mirrors Encode,
            // where a null or empty set goes out as 0, so status and value round-trip; a real set
            // numbered 0 cannot be told apart.
            this.CurrentStatus.e.set = enumSetValue == 0 ? null : enumSetValue.ToString();
            this.CurrentStatus.e.Value = enumValue;

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.PreviousStatus = new EnumWrapper(new XmlEnum());
            this.PreviousStatus.e.set = enumSetValue == 0 ? null : enumSetValue.ToString();
            this.PreviousStatus.e.Value = enumValue;

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.Value = new EnumWrapper(new XmlEnum());
            this.Value.e.set = enumSetValue == 0 ? null : enumSetValue.ToString();
            this.Value.e.Value = enumValue;

            // The flag is read before the string, matching the order in Encode: the string is
            // always on the wire, and the flag says whether it means anything. With the flag false
            // the text is dropped to null, so an empty string sent as filler does not become a
            // text value.
            bool provideValueString = rdr.ReadBooleanAP();
            this.Value.e.text = rdr.ReadStringAP();
            if (!provideValueString)
                this.Value.e.text = null;

            enumValue = rdr.ReadEnum16AP();
            enumSetValue = rdr.ReadEnum16AP();
            this.Units = new EnumWrapper(enumSetValue, enumValue);

            this.Message = ReadEmptyStringAsNull(rdr);
            this.UniqueIdentifier = rdr.ReadStringAP();
            this.RawEvent = ReadEmptyStringAsNull(rdr);
            
            // GraphicAliasString may be absent from the stream, so a close tag here ends the
            // event; the BACnet properties block is looked for only when the alias string was
            // read, because Encode always writes the alias before that block.
            if (!rdr.PeekForClose()) //if GraphicAliasString is null, Plato client doesn't write it out
            {
                this.GraphicAliasString = rdr.ReadStringAP();

                // The properties block is optional and is present only when the sender had
                // non-null BACnetProperties; without the peek, an event lacking it would fail on
                // the open tag.
                if (rdr.PeekForOpenCS(bacnetPropertiesTag))
                {
                    rdr.ReadOpenTag(bacnetPropertiesTag);
                    FmsEventBACnetProperties bacnetProps = new FmsEventBACnetProperties();
                    bacnetProps.Decode(rdr);
                    this.BACnetProperties = bacnetProps;
                    rdr.ReadCloseTag(bacnetPropertiesTag);
                }
            }

        }

        private string ReadEmptyStringAsNull(BACnetReader rdr)
        {
            string txt = rdr.ReadStringAP();

            // The length check throws if the reader ever returns null; this relies on ReadStringAP
            // returning an empty string for an empty value.
            if (txt.Length == 0)
                return null;
            else
                return txt;
        }

        #endregion
        /// <summary>
        /// bacnetPropertiesTag is the context tag that brackets the optional BACnet properties
        /// block in Encode and Decode, so both sides must use the same value. maxFixedSize is the
        /// fixed part of BACnetMaxSize; the string fields are added to it one by one, so a new
        /// fixed-size field in Encode means raising this sum.
        /// </summary>
        private const int bacnetPropertiesTag = 0, maxFixedSize = 170 + 18; // encodings (CAL property will never be encoded)
    }
}
