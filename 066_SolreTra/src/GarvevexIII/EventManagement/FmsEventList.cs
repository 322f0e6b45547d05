using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.EventManagement.Collections;


namespace SolreTra.GarvevexIII.EventManagement
{
	#region --- class FmsEventList, FmsEventListItem ---

	/// <summary>
	/// FmsEventList is a list of items to operate against.
	/// <para>
	/// Context of where items are taken from determines the operation of
	///	the other get, setEventsForwarded, acknowledge, respond or delete commands.
	/// </para>
	/// <para>
	/// For the "get" commands the item list is used for selecting
	/// specific items.
	/// After getting events the last event is used in the next
	/// get request.
	/// This ItemList allows a client program to maintain its own pagination.
	/// </para>
	/// </summary>
	[Serializable]
	[XmlRoot("fms_event_list",
		 Namespace="http://solretra.com/GarvevexIII/2002/1/EventAndAudit",
		 IsNullable=false)]
	public sealed class FmsEventList
	{
		[XmlAttribute("user")]
		public string User;
		[XmlAttribute("remain")]
		public string Remain;
		[XmlAttribute("maxRequestSize")]
		public string MaxRequestSize;
		[XmlAttribute("mms_updates_supported")]
		public bool MMSUpdatesSupported;
		[XmlAttribute("mms_customfilter_allowed")]
		public bool MMSCustomFilterAllowed;
		[XmlAttribute("mms_paging_allowed")]
		public bool MMSPagingAllowed;
		[XmlElement("fms_event_list_item")]
		public FmsEventListItem[] Items;


		/// <summary>
		/// No-argument constructor is a requirement for XMLSerializer class.
		/// </summary>
		public FmsEventList()
		{
		}

		/// <summary>
		/// FmsEventList Constructor with default size of items.
		/// </summary>
		/// <param name="user">
		/// user trying to access entries.
		/// </param>
		/// <param name="itemCount">
		/// default size of Items.
		/// </param>
		public FmsEventList(string user, short itemCount)
		{
			// The array is allocated with itemCount null slots. The caller must fill every slot
			// before serializing or calling ProcessList.
			User = user;
			Items = new FmsEventListItem[itemCount];
		}

		/// <summary>
		/// Copies only the identifier and the forwarding flag from the event. Other item fields
		/// keep their constructor defaults.
		/// </summary>
		public FmsEventList (string user, FmsEvent anEvent)
		{
			User = user;
			Items = new FmsEventListItem[1];
			Items[0] = new FmsEventListItem(anEvent.UniqueIdentifier);
			Items[0].ForwardingRequired = anEvent.ForwardingRequired;
		}

		/// <summary>
		/// Every element must be an FmsEvent, or the cast throws InvalidCastException. An empty
		/// list gives an empty Items array, not null.
		/// </summary>
		public FmsEventList (string user, ArrayList events)
		{
			User = user;
			Items = new FmsEventListItem [events.Count];

			for (int i = 0; i < events.Count; i++)
			{
				FmsEvent anEvent = (FmsEvent) events [i];

				Items [i] = new FmsEventListItem (anEvent.UniqueIdentifier);
				Items [i].ForwardingRequired = anEvent.ForwardingRequired;
			}
		}

		/// <summary>
		/// FmsEventList Constructor with a single item.
		/// </summary>
		/// <param name="eventUniqueIdentifier"></param>
		public FmsEventList (string eventUniqueIdentifier)
		{
			User = string.Empty;
			Items = new FmsEventListItem[1];
			Items[0] = new FmsEventListItem(eventUniqueIdentifier);
		}

		public FmsEventList (IList<string> events)
		{
			User = string.Empty;
			Items = new FmsEventListItem [events.Count];

			for (int i = 0; i < events.Count; i++)
			{
				Items [i] = new FmsEventListItem (events [i]);
			}
		}

		public FmsEventList (IList<FmsEvent> events)
		{
			User = string.Empty;
			Items = new FmsEventListItem [events.Count];

			for (int i = 0; i < events.Count; i++)
			{
				Items [i] = new FmsEventListItem (events [i].UniqueIdentifier);
				Items [i].ForwardingRequired = events [i].ForwardingRequired;
			}
		}

		/// <summary>
		/// Schema Name.
		/// </summary>
		[XmlIgnore]
		public static string SchemaFile
		{
			get
			{
				return "fms_event_list.xsd";
			}
		}

		/// <summary>
		/// A serialized representation of the instance.
		/// </summary>
		/// <returns>
		/// A <see cref="string">String</see> containing the serialized
		/// (XML) instance.
		/// </returns>
		public override string ToString()
		{
			XmlSerializer mySerializer =
				new XmlSerializer(typeof(FmsEventList));
			StringWriter myWriter = new StringWriter();
			XmlTextWriter xmlWriter = new XmlTextWriter(myWriter);
			// Writing an empty raw string first keeps the XmlSerializer from emitting an XML
			// declaration, so the output is a bare element. ToResultString relies on the same
			// behavior when it nests the element.
			xmlWriter.WriteRaw("");
			mySerializer.Serialize(xmlWriter, this);
			xmlWriter.Close();
			myWriter.Close();

			return myWriter.ToString();
		}

		/// <summary>
		/// A serialized representation of the item instance
		/// restructured as an XmlNode.
		/// </summary>
		/// <returns>
		/// A <see cref="XmlNode">XmlNode</see> containing the serialized
		/// (XML) instance.
		/// </returns>
		public XmlNode ToXmlNode()
		{
			XmlDocument xmlDoc = new XmlDocument();

			// Serializes to text and parses it again. Each call allocates a new XmlDocument that
			// owns the returned node.
			xmlDoc.LoadXml(ToString());

			return xmlDoc.DocumentElement;
		}

		public XmlNode ToResultXmlNode()
		{
			XmlDocument xmlDoc = new XmlDocument();

			xmlDoc.LoadXml(ToResultString());

			return xmlDoc.DocumentElement;
		}


		/// <summary>
		/// A serialized representation of the instance wrapped in a result element.
		/// </summary>
		/// <returns>
		/// A <see cref="string">String</see> containing the serialized
		/// (XML) instance.
		/// </returns>
		public string ToResultString()
		{
			XmlSerializer mySerializer =
				new XmlSerializer(typeof(FmsEventList));
			StringWriter myWriter = new StringWriter();
			XmlTextWriter xmlWriter = new XmlTextWriter(myWriter);
			// The serialized list is nested inside a "result" element. For a caller that parses
			// this string, the document element is therefore "result", not "fms_event_list".
			xmlWriter.WriteStartElement("result");
			mySerializer.Serialize(xmlWriter, this);
			xmlWriter.WriteEndElement();
			xmlWriter.Close();
			myWriter.Close();

			return myWriter.ToString();
		}

		/// <summary>
		/// Deserializes typed object from a string.
		/// </summary>
		/// <param name="xml">
		/// XML to be deserialized.
		/// </param>
		/// <returns>
		/// An instance of type object deserialized from a string.
		/// </returns>
		public static FmsEventList FromString(string xml)
		{
			XmlSerializer mySerializer =
				new XmlSerializer(typeof(FmsEventList));

			StringReader myReader = new StringReader(xml);
			// Throws InvalidOperationException if the XML does not match the fms_event_list root
			// and namespace.
			FmsEventList evntList =
				(FmsEventList)mySerializer.Deserialize(myReader);
			myReader.Close();

			return evntList;
		}

		/// <summary>
		/// Calls the handler once per item with the list's User, in array order. Items must be
		/// non-null; the no-argument constructor leaves the array null unless deserialization fills
		/// it. The method returns this list so calls can be chained.
		/// </summary>
		public FmsEventList ProcessList (ItemHandler handler)
		{
			foreach (FmsEventListItem item in this.Items)
				handler (this.User, item);

			return this;
		}

		public delegate void ItemHandler (string user, FmsEventListItem item);
	}


	/// <summary>
	/// FMSEventListItem
	/// </summary>
	[Serializable]
	public sealed class FmsEventListItem
	{
		/// <summary>
		/// GUID for referencing the event.
		/// </summary>
		[XmlAttribute("unique_identifier")]
		public string UniqueIdentifier;

		[XmlAttribute("result")]
		public ResultEnum Result;

		/// <summary>
		/// Enumeration for event state
		/// </summary>
		[XmlAttribute("state")]
		public StateEnum State;

		/// <summary>
		/// Has the annotation stated occured yet?
		/// </summary>
		[XmlAttribute("annotation_count")]
		public AnnotationCountEnum AnnotationCount;

		/// <summary>
		/// Does this event require forwarding?
		/// </summary>
		[XmlAttribute("forwarding_required")]
		public bool ForwardingRequired;

		/// <summary>
		/// No-argument constructor is a requirement for XMLSerializer class.
		/// </summary>
		public FmsEventListItem()
		{
			// Defaults matter here because deserialization keeps them for any attribute the XML
			// leaves out. In particular, ForwardingRequired stays true unless the XML gives it.
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
			ForwardingRequired = true;
		}

		/// <summary>
		/// FmsEventListItem constructor
		/// </summary>
		/// <param name="uniqueIdentifier">
		/// GUID convert to string.
		/// </param>
		public FmsEventListItem (string uniqueIdentifier)
		{
			UniqueIdentifier = uniqueIdentifier;
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
			ForwardingRequired = true;
		}

		/// <summary>
		/// State and annotation count come from the index entry. Forwarding is still forced to
		/// true, whatever the entry holds.
		/// </summary>
		public FmsEventListItem (EventRepositoryIndexItem index)
		{
			UniqueIdentifier = index.UniqueIdentifier;
			Result = ResultEnum.Ok;
			State = index.State;
			AnnotationCount = index.AnnotationCount;
			ForwardingRequired = true;
		}

		public FmsEventListItem (Guid guid)
		{
			UniqueIdentifier = guid.ToString();
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
			ForwardingRequired = true;
		}
	}

	#endregion

}
