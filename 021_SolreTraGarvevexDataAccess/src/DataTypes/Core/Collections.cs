/*
 * Value types of the Garvevex XML: ArrayList-based collections (list, listof, struct, objects,
 * items) plus an item, an error, passthrough XML and a query result. Each type writes itself to an
 * XmlWriter, and most can be rebuilt from an XmlReader. The collections leave the per-value loop
 * to CustomSerializableObject.WriteChildren and ReadChildren, giving the outer element name and,
 * for list and struct only, a wrapper element around each value. A GarvevexItem keeps whichever
 * ObjectInstance or GarvevexError its children yield. Each GarvevexSerializableValue attribute
 * carries the same element name its class writes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>Base of the Garvevex collection values.</summary>
    [Serializable]
    public abstract class GarvevexCollection : ArrayList, ICustomSerializable
    {
        protected GarvevexCollection() { }

        protected GarvevexCollection(int capacity) : base(capacity) { }

        protected GarvevexCollection(ICollection values) : base(values) { }

        /// <summary>
        /// Each concrete collection writes its own outer element.
        /// </summary>
        public abstract void Serialize(XmlWriter wrtr);

        /// <summary>
        /// Returns the text form by passing this collection to the shared serializer.
        /// </summary>
        public string Serialize()
        {
            return CustomSerializableObject.Serialize(this);
        }
    }

    /// <summary>&lt;list&gt;&lt;listElement&gt;value&lt;/listElement&gt;...&lt;/list&gt;</summary>
    [Serializable]
    [GarvevexSerializableValue("list")]
    public class GarvevexList : GarvevexCollection
    {
        public GarvevexList() { }

        public GarvevexList(int capacity) : base(capacity) { }

        public GarvevexList(ICollection values) : base(values) { }

        /// <summary>
        /// Copies any enumerable into an array so the ICollection constructor can take it; a null
        /// argument throws ArgumentNullException. An argument that is already an ICollection binds
        /// to the overload above instead, because that type is more specific.
        /// </summary>
        public GarvevexList(IEnumerable values) : base(values.Cast<object>().ToArray()) { }

        public override void Serialize(XmlWriter wrtr)
        {
            // Each value is wrapped in listElement, unlike listof, whose values are written bare.
            CustomSerializableObject.WriteChildren(wrtr, "list", "listElement", this);
        }

        public static GarvevexList Deserialize(XmlReader rdr)
        {
            // The wrapper name must match the one Serialize writes, or the values are not found.
            return new GarvevexList(CustomSerializableObject.ReadChildren(rdr, "listElement"));
        }
    }

    /// <summary>&lt;listof&gt;value...&lt;/listof&gt;</summary>
    [Serializable]
    [GarvevexSerializableValue("listof")]
    public class GarvevexListOf : GarvevexCollection
    {
        public GarvevexListOf() { }

        public GarvevexListOf(int capacity) : base(capacity) { }

        public GarvevexListOf(ICollection values) : base(values) { }

        public override void Serialize(XmlWriter wrtr)
        {
            // A null wrapper name puts the values straight under listof.
            CustomSerializableObject.WriteChildren(wrtr, "listof", null, this);
        }

        public static GarvevexListOf Deserialize(XmlReader rdr)
        {
            return new GarvevexListOf(CustomSerializableObject.ReadChildren(rdr, null));
        }
    }

    /// <summary>A listof whose values are all of one type.</summary>
    [Serializable]
    public class GarvevexListOf<T> : GarvevexListOf, IEnumerable<T>
    {
        public GarvevexListOf() { }

        /// <summary>
        /// ToArray supplies the ICollection that the base constructor copies.
        /// </summary>
        public GarvevexListOf(IEnumerable<T> values) : base(values.ToArray()) { }

        /// <summary>
        /// The typed Add checks the value's type at compile time. The untyped ArrayList.Add stays
        /// reachable through the base types.
        /// </summary>
        public void Add(T value)
        {
            base.Add(value);
        }

        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            // Cast throws InvalidCastException during enumeration if a value of another type was
            // added through a base type.
            return this.Cast<T>().GetEnumerator();
        }
    }

    /// <summary>&lt;struct&gt;&lt;structElement&gt;value&lt;/structElement&gt;...&lt;/struct&gt;</summary>
    [Serializable]
    [GarvevexSerializableValue("struct")]
    public class GarvevexStruct : GarvevexCollection
    {
        public GarvevexStruct() { }

        public GarvevexStruct(int capacity) : base(capacity) { }

        public GarvevexStruct(ICollection values) : base(values) { }

        public override void Serialize(XmlWriter wrtr)
        {
            CustomSerializableObject.WriteChildren(wrtr, "struct", "structElement", this);
        }

        public static GarvevexStruct Deserialize(XmlReader rdr)
        {
            return new GarvevexStruct(CustomSerializableObject.ReadChildren(rdr, "structElement"));
        }
    }

    /// <summary>&lt;objects&gt;&lt;object .../&gt;...&lt;/objects&gt;</summary>
    [Serializable]
    [GarvevexSerializableValue("objects")]
    public class GarvevexObjects : GarvevexCollection
    {
        public GarvevexObjects() { }

        public GarvevexObjects(int capacity) : base(capacity) { }

        public GarvevexObjects(ICollection values) : base(values) { }

        /// <summary>
        /// new hides the ArrayList indexer only for callers typed as GarvevexObjects. The getter's
        /// cast throws InvalidCastException for an entry that is not an ObjectInstance.
        /// </summary>
        public new ObjectInstance this[int index]
        {
            get { return (ObjectInstance)base[index]; }
            set { base[index] = value; }
        }

        public override void Serialize(XmlWriter wrtr)
        {
            CustomSerializableObject.WriteChildren(wrtr, "objects", null, this);
        }

        public static GarvevexObjects Deserialize(string xmlRepresentation)
        {
            // The result of InitDeserialize goes to the XmlReader overload below.
            return Deserialize(CustomSerializableObject.InitDeserialize(xmlRepresentation));
        }

        public static GarvevexObjects Deserialize(XmlReader rdr)
        {
            // MoveToContent skips the declaration, comments and whitespace, so the reader sits on
            // the objects element before its children are read.
            rdr.MoveToContent();
            return new GarvevexObjects(CustomSerializableObject.ReadChildren(rdr, null));
        }
    }

    /// <summary>
    /// One read item: &lt;item reference="ref" propertyList="id id"/&gt; asks, and the answer holds
    /// the object read (or an error) inside the item.
    /// </summary>
    [Serializable]
    [GarvevexSerializableValue("item")]
    public class GarvevexItem : ICustomSerializable
    {
        public GarvevexItem() { }

        /// <summary>An item asking for some properties of a reference.</summary>
        public GarvevexItem(string reference, ushort[] propertyList)
        {
            ReferenceString = reference;
            // Ids are joined with single spaces: {85, 28} becomes "85 28". A null array throws
            // ArgumentNullException.
            PropertyList = string.Join(" ", propertyList);
        }

        public DataReference Reference { get; set; }

        /// <summary>
        /// Setting parses through DataReference.Parse, so the stored reference is an MstpReference
        /// or a PartiallyQualifiedReference, and null clears it. Reading gives that object's
        /// ToString, not necessarily the text that was set.
        /// </summary>
        public string ReferenceString
        {
            get { return Reference == null ? null : Reference.ToString(); }
            set { Reference = value == null ? null : DataReference.Parse(value); }
        }

        /// <summary>The property ids to read, separated by spaces.</summary>
        public string PropertyList { get; set; }

        /// <summary>The class the item is expected to be of, when known.</summary>
        public int? JalberioClass { get; set; }

        public ObjectInstance ReadObject { get; set; }

        public GarvevexError Error { get; set; }

        public void Serialize(XmlWriter wrtr)
        {
            // Attributes are written only when set, followed by the read object and the error as
            // children. With none of them, the result is an empty item element.
            wrtr.WriteStartElement("item");
            if (Reference != null)
                wrtr.WriteAttributeString("reference", Reference.ToString());
            if (PropertyList != null)
                wrtr.WriteAttributeString("propertyList", PropertyList);
            if (ReadObject != null)
                ReadObject.Serialize(wrtr);
            if (Error != null)
                Error.Serialize(wrtr);
            wrtr.WriteEndElement();
        }

        public static GarvevexItem Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            var item = new GarvevexItem();
            // GetAttribute returns null for an absent attribute, which leaves Reference null.
            item.ReferenceString = rdr.GetAttribute("reference");
            item.PropertyList = rdr.GetAttribute("propertyList");
            // Children of any other kind are read and discarded. With several objects or errors,
            // the last one of each kind is kept.
            foreach (object value in CustomSerializableObject.ReadChildren(rdr, null))
            {
                if (value is ObjectInstance) item.ReadObject = (ObjectInstance)value;
                else if (value is GarvevexError) item.Error = (GarvevexError)value;
            }
            // An answer without a reference attribute takes its reference from the object read.
            if (item.Reference == null && item.ReadObject != null)
                item.ReferenceString = item.ReadObject.ReferenceString;
            return item;
        }
    }

    /// <summary>&lt;items&gt;&lt;item&gt;...&lt;/item&gt;...&lt;/items&gt;</summary>
    [Serializable]
    [GarvevexSerializableValue("items")]
    public class GarvevexItems : GarvevexCollection
    {
        public GarvevexItems() { }

        public GarvevexItems(ICollection values) : base(values) { }

        public override void Serialize(XmlWriter wrtr)
        {
            CustomSerializableObject.WriteChildren(wrtr, "items", null, this);
        }

        public static GarvevexItems Deserialize(string xmlRepresentation)
        {
            return Deserialize(CustomSerializableObject.InitDeserialize(xmlRepresentation));
        }

        public static GarvevexItems Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            // Positions the reader as Deserialize of objects does, then collects every child as
            // read.
            return new GarvevexItems(CustomSerializableObject.ReadChildren(rdr, null));
        }
    }

    /// <summary>A device error: &lt;error code="n"/&gt;.</summary>
    [Serializable]
    [GarvevexSerializableValue("error")]
    public class GarvevexError : ICustomSerializable
    {
        public GarvevexError() { }

        public GarvevexError(ushort code) { Code = code; }

        public ushort Code { get; set; }

        public void Serialize(XmlWriter wrtr)
        {
            wrtr.WriteStartElement("error");
            wrtr.WriteAttributeString("code", Code.ToString(System.Globalization.CultureInfo.InvariantCulture));
            wrtr.WriteEndElement();
        }

        public static GarvevexError Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            // A missing code attribute reads as 0. A code that is not a number, or is above 65535,
            // makes ushort.Parse throw.
            var error = new GarvevexError(ushort.Parse(rdr.GetAttribute("code") ?? "0", System.Globalization.CultureInfo.InvariantCulture));
            // Skip moves past the whole error element, children included, so the caller's reader
            // continues after it.
            rdr.Skip();
            return error;
        }

        public override string ToString()
        {
            return Code.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>Ready-made XML passed through as it stands.</summary>
    [Serializable]
    public class UnprocessedXml : ICustomSerializable
    {
        /// <summary>
        /// Starts with empty text, not null.
        /// </summary>
        public UnprocessedXml() : this(string.Empty) { }

        public UnprocessedXml(string xml) { Xml = xml; }

        public string Xml { get; set; }

        /// <summary>
        /// Data is a second name for Xml; both read and write the same value.
        /// </summary>
        public string Data
        {
            get { return Xml; }
            set { Xml = value; }
        }

        public void Serialize(XmlWriter wrtr)
        {
            // WriteRaw copies the text with no escaping or checking, so it must already be XML
            // that fits at this point of the output.
            wrtr.WriteRaw(Xml ?? string.Empty);
        }

        public override string ToString()
        {
            return Xml;
        }
    }

    /// <summary>
    /// A status and the records a query returned:
    /// &lt;QueryResult ResultCode="n"&gt;&lt;ErrorMessage/&gt;&lt;RecordsetXml&gt;xml&lt;/RecordsetXml&gt;&lt;/QueryResult&gt;.
    /// </summary>
    [Serializable]
    public class QueryResult : ICustomSerializable
    {
        public QueryResult(GarvevexIII.Constants.Status code, UnprocessedXml recordset)
        {
            ResultCode = code;
            RecordSetXML = recordset;
            // Starting empty makes Serialize write ErrorMessage with text rather than null.
            ErrorMessage = string.Empty;
        }

        public QueryResult(StatusResult status, UnprocessedXml recordset) : this(status.Code, recordset)
        {
            // Runs after the chained constructor and replaces the empty message with the status
            // note, when one is given.
            ErrorMessage = status.Note ?? string.Empty;
        }

        public GarvevexIII.Constants.Status ResultCode { get; set; }

        public string ErrorMessage { get; set; }

        public UnprocessedXml RecordSetXML { get; set; }

        public void Serialize(XmlWriter wrtr)
        {
            wrtr.WriteStartElement("QueryResult");
            // The code is written as its number, cast to ushort.
            wrtr.WriteAttributeString("ResultCode", ((ushort)ResultCode).ToString(System.Globalization.CultureInfo.InvariantCulture));
            wrtr.WriteElementString("ErrorMessage", ErrorMessage ?? string.Empty);
            wrtr.WriteStartElement("RecordsetXml");
            // A null record set still writes an empty RecordsetXml element, so the element layout
            // stays the same.
            RecordSetXML?.Serialize(wrtr);
            wrtr.WriteEndElement();
            wrtr.WriteEndElement();
        }
    }
}
