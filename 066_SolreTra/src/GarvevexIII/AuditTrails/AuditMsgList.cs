using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.AuditTrails.Collections;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines a list of audit messages.
	/// </summary>
	[Serializable, XmlRoot("audit_msg_list", Namespace="http://bas-vendor.example/GarvevexIII/2002/1/EventAndAudit", IsNullable=false)]
	public class AuditMsgList
	{
		#region --- Attributes ---

		/// <summary>
		/// Attribute for the user to identify the source of the trigger of the report.
		/// </summary>
		[XmlAttribute("user")] public string User;
		/// <summary>
		/// Indicates how many items in the scoped list that are remaining for a specified DEVICE that are notCOV subscribed in the Notification Server class.
		/// </summary>
		[XmlAttribute("remain")] public string Remain;
		/// <summary>
		/// Indicates the maximum request size for a specified DEVICE.
		/// </summary>
		[XmlAttribute("maxRequestSize")] public string MaxRequestSize;
		/// <summary>
		/// An attribute indicating that the DEVICE/CONTROLLER supports status_updates.
		/// </summary>
		[XmlAttribute("mms_updates_supported")] public bool MMSUpdatesSupported = false;
		/// <summary>
		/// An attribute indicating that the DEVICE/CONTROLLER supports filtering_criteria.
		/// </summary> 
		[XmlAttribute("mms_customfilter_allowed")] public bool MMSCustomFilterAllowed = false;
		/// <summary>
		/// An attribute indicating that the DEVICE/CONTROLLER supports paging.
		/// </summary>
		[XmlAttribute("mms_paging_allowed")] public bool MMSPagingAllowed = false;

		#endregion --- Attributes ---

		#region --- Sub-Elements ---

		/// <summary>
		/// The audit message items of this list.
		/// </summary>
		[XmlElement("audit_msg_item")] public AuditMsgItem[] Items;
		
		#endregion --- Sub-Elements ---
		
		/// <summary>
		/// The default constructor for the AuditListMsg class.
		/// </summary>
		public AuditMsgList()
		{
		}
		
		/// <summary>
		/// The constructor for the AuditListMsg class that takes the arguments necessary to build this class.
		/// </summary>
		/// <param name="user">The username of the user generating the audit.</param>
		/// <param name="itemCount">The number of items that need to be allocated for the number of audits this report will contain.</param>
		public AuditMsgList(string user, short itemCount)
		{
			// Every slot starts null; the caller must fill each one before ToString or
			// ProcessList, or those will write or pass null items.
			User = user;
			// A negative itemCount throws here, since array sizes cannot be negative.
			Items = new AuditMsgItem[itemCount];
		}

		/// <summary>
		/// Creates an <see cref="AuditMsgList"/> instance that contains a single
		/// <see cref="AuditMsgItem"/> based on the specified arguments.
		/// </summary>
		/// <param name="user">The user associated with the audit.</param>
		/// <param name="audit">The single <see cref="AuditMsg"/> instance that the list will store.</param>
		public AuditMsgList(string user, AuditMsg audit)
		{
			User = user;
			Items = new AuditMsgItem[1];
			// Only the identifier is copied; the item keeps the default Ok result, Normal state
			// and no annotations.
			Items[0] = new AuditMsgItem(audit.UniqueIdentifier);
		}

		/// <summary>
		/// Creates an <see cref="AuditMsgList"/> instance that contains one
		/// <see cref="AuditMsgItem"/> for each <see cref="AuditMsg"/> instance
		/// in the list provided based on the specified arguments.
		/// </summary>
		/// <param name="user">The user associated with the audit.</param>
		/// <param name="audits">The list of <see cref="AuditMsg"/> instances to store.</param>
		public AuditMsgList(string user, System.Collections.ArrayList audits)
		{
			// Assign the user.
			User = user;
			// Allocate the audit list items.
			Items = new AuditMsgItem[audits.Count];
			// Iterate through each audit and add it to the item list.
			for (int i = 0; i < audits.Count; i++)
			{
				// The cast throws InvalidCastException if any element is not an AuditMsg, and a
				// null element throws when its identifier is read.
				AuditMsg audit = (AuditMsg)audits[i];
				Items[i] = new AuditMsgItem(audit.UniqueIdentifier);
			}
		}

		/// <summary>
		/// Creates an <see cref="AuditMsgList"/> instance that contains a single
		/// <see cref="AuditMsgItem"/> based on the specified arguments.
		/// </summary>
		/// <param name="auditUniqueIdentifier">
		/// The <see cref="AuditMsg.UniqueIdentifier"/> of the <see cref="AuditMsg"/>
		/// that the list will store.
		/// </param>
		public AuditMsgList(string auditUniqueIdentifier)
		{
			// Lists built from identifiers alone carry an empty user rather than null, so the user
			// attribute is still written.
			User = string.Empty;
			Items = new AuditMsgItem[1];
			Items[0] = new AuditMsgItem(auditUniqueIdentifier);
		}

		/// <summary>
		/// Creates an <see cref="AuditMsgList"/> instance that contains a single
		/// <see cref="AuditMsgItem"/> based on the specified arguments.
		/// </summary>
		/// <param name="audits">
		/// The list of <see cref="AuditMsg.UniqueIdentifier"/> s of the <see cref="AuditMsg"/> s
		/// that the list will store.
		/// </param>
		public AuditMsgList(System.Collections.Generic.IList<string> audits)
		{
			// An empty list gives a zero-length Items array, not null.
			User = string.Empty;
			// Allocate the audit list items.
			Items = new AuditMsgItem[audits.Count];
			// Iterate through each audit and add it to the item list.
			for (int index = 0; index < audits.Count; index++)
			{
				Items[index] = new AuditMsgItem(audits[index]);
			}
		}

		/// <summary>
		/// Creates an <see cref="AuditMsgList"/> instance that contains one
		/// <see cref="AuditMsgItem"/> for each <see cref="AuditMsg"/> instance
		/// in the list provided based on the specified arguments.
		/// </summary>
		/// <param name="audits">The list of <see cref="AuditMsg"/> instances to store.</param>
		public AuditMsgList(System.Collections.Generic.IList<AuditMsg> audits)
		{
			User = string.Empty;
			// Allocate the audit list items.
			Items = new AuditMsgItem[audits.Count];
			// Iterate through each audit and add it to the item list.
			for (int index = 0; index < audits.Count; index++)
			{
				// A null entry in audits throws NullReferenceException here.
				Items[index] = new AuditMsgItem(audits[index].UniqueIdentifier);
			}
		}

		#region --- Public Abstract Properties ---

		/// <summary>
		/// Gets the schema file appropriate for this class.
		/// </summary>
		[XmlIgnore]
		public static string SchemaFile
		{
			// This value is only a file name; it is never used to validate the XML in this class.
			get { return "audit_msg_list.xsd"; }
		}

		#endregion //--- Public Abstract Properties ---

		#region --- Public Methods ---

		/// <summary>
		/// Converts this list into it's XML document element representation.
		/// </summary>
		/// <returns>The XML document element that represents this list.</returns>
		public override string ToString()
		{
			XmlSerializer xs = new XmlSerializer(typeof(AuditMsgList));
			StringWriter sw = new StringWriter();
			XmlTextWriter xww = new XmlTextWriter(sw);
			// The empty raw write puts the writer into content state first, so no XML declaration
			// is emitted ahead of the root element.
			xww.WriteRaw("");
			// Serialization follows the XmlRoot attribute, so the root is audit_msg_list in the
			// EventAndAudit namespace.
			xs.Serialize(xww, this);
			xww.Close();
			sw.Close();
			
			// The StringWriter keeps its text after Close, so reading it here still returns the
			// whole document.
			return sw.ToString();
		}

		/// <summary>
		/// Converts this list into it's XML document element representation.
		/// </summary>
		/// <returns>The XML document element that represents this list.</returns>
		public string ToResultString()
		{
			XmlSerializer xs = new XmlSerializer(typeof(AuditMsgList));
			StringWriter sw = new StringWriter();
			XmlTextWriter xww = new XmlTextWriter(sw);
			xww.WriteRaw("");
			// The list is wrapped in a result element, so the output has result as its outer
			// element and audit_msg_list inside it.
			xww.WriteStartElement("result");
			xs.Serialize(xww, this);
			xww.WriteEndElement();
			xww.Close();
			sw.Close();
			
			return sw.ToString();
		}

		/// <summary>
		/// Static method to convert an xml string into an
		/// AuditMsgList object.
		/// </summary>
		public static AuditMsgList FromString(string xml)
		{
			XmlSerializer xs = new XmlSerializer(typeof(AuditMsgList));
			StringReader sr = new StringReader(xml);
			// A string whose root is not audit_msg_list in the expected namespace makes
			// Deserialize throw InvalidOperationException.
			AuditMsgList newVal = (AuditMsgList)xs.Deserialize(sr);
			sr.Close();
			return newVal;
		}

		public XmlNode ToXmlNode()
		{
			XmlDocument xmlDoc = new XmlDocument();
			// Parses the wrapped form, so the node returned is the result element, not
			// audit_msg_list.
			xmlDoc.LoadXml(ToResultString());
			return xmlDoc.DocumentElement;
		}

		public delegate void ItemHandler(AuditMsgItem item);

		/// <summary>
		/// Returns this list so calls can be chained; a null Items array throws on the foreach.
		/// </summary>
		public AuditMsgList ProcessList(ItemHandler handler)
		{
			foreach(AuditMsgItem item in this.Items)
				handler.Invoke(item);
			return this;
		}

		#endregion //--- Public Methods ---
	}
}
