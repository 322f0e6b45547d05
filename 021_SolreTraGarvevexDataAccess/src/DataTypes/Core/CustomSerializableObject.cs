/*
 * Converts Garvevex values to XML text and back. Writing starts at Serialize(object), which hands
 * the value to SerializeGarvevexValue. That method chooses the element by the value's kind, lets
 * ICustomSerializable values write themselves, recurses into object arrays and falls back to
 * XmlSerializer. Reading uses a reader placed by InitDeserialize: DeserializeGarvevexValue
 * switches on the element name for built-in kinds and otherwise looks the name up in a lazily
 * built table of attributed types. ReadChildren and WriteChildren handle sequences of values,
 * optionally with a wrapper element around each, and call back into the single-value methods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>A value that writes itself as Garvevex XML.</summary>
    public interface ICustomSerializable
    {
        void Serialize(XmlWriter wrtr);
    }

    /// <summary>Names the XML element(s) a value type is written as and read from.</summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class GarvevexSerializableValueAttribute : Attribute
    {
        /// <summary>
        /// A single name is stored as a one-element array, so the type table reads Names the same
        /// way whichever constructor was used.
        /// </summary>
        public GarvevexSerializableValueAttribute(string name) : this(new[] { name }) { }

        public GarvevexSerializableValueAttribute(string[] names) { Names = names; }

        public string[] Names { get; private set; }
    }

    /// <summary>
    /// Base of the Garvevex XML values, and the writer/reader of every value kind
    /// (string, boolean, numbers, enum, list, listof, array, struct, items, objects, command ...).
    /// </summary>
    [Serializable]
    public abstract class CustomSerializableObject : ICustomSerializable, IXmlSerializable
    {
        /// <summary>Raw text written before an element; empty, so no declaration is written.</summary>
        protected string AssemblyInfo { get { return string.Empty; } }

        /// <summary>Writes this value; by default through the value's own IXmlSerializable.WriteXml.</summary>
        public virtual void Serialize(XmlWriter wrtr)
        {
            ((IXmlSerializable)this).WriteXml(wrtr);
        }

        /// <summary>The XML text of this value.</summary>
        public string Serialize()
        {
            // Goes through the static writer, which sees this object as ICustomSerializable and
            // routes it back to the virtual Serialize(XmlWriter).
            return Serialize(this);
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Reading does not go through IXmlSerializable; values are read by
        /// DeserializeGarvevexValue and the static Deserialize methods it finds.
        /// </summary>
        void IXmlSerializable.ReadXml(XmlReader reader)
        {
            throw new NotSupportedException();
        }

        void IXmlSerializable.WriteXml(XmlWriter writer)
        {
            Serialize(writer);
        }

        /// <summary>The XML text of any Garvevex value.</summary>
        public static string Serialize(object value)
        {
            // Invariant culture keeps number text independent of the machine's locale. No XML
            // declaration is written because WriteStartDocument is never called.
            var sw = new StringWriter(CultureInfo.InvariantCulture);
            using (var w = new XmlTextWriter(sw))
            {
                SerializeGarvevexValue(value, w);
                // Pushes any buffered output into the StringWriter before its text is taken.
                w.Flush();
            }
            return sw.ToString();
        }

        /// <summary>A reader placed on the first element of the text.</summary>
        public static XmlReader InitDeserialize(string xmlRepresentation)
        {
            var reader = new XmlTextReader(new StringReader(xmlRepresentation));
            // Whitespace-only text between elements is dropped, so value reads see only elements
            // and their content.
            reader.WhitespaceHandling = WhitespaceHandling.None;
            // Skips any declaration or comments so the reader stands on the first element; the
            // caller owns and disposes the reader.
            reader.MoveToContent();
            return reader;
        }

        /// <summary>Writes a value as its Garvevex element.</summary>
        public static void SerializeGarvevexValue(object value, XmlWriter wrtr)
        {
            // A null value writes nothing. Inside an array the item is therefore lost on reading,
            // while WriteChildren with a wrapper leaves an empty wrapper that ReadChildren reads
            // back as null.
            if (value == null)
            {
                return;
            }
            // Checked first, so types such as GarvevexTime or GarvevexBACoid write their own
            // element before any generic rule can apply.
            var custom = value as ICustomSerializable;
            if (custom != null)
            {
                custom.Serialize(wrtr);
                return;
            }
            var enumValue = value as GarvevexEnum;
            if (enumValue != null)
            {
                wrtr.WriteStartElement("enum");
                // The set attribute appears only when SetIdSpecified; the element text is the
                // element id.
                if (enumValue.SetIdSpecified)
                    wrtr.WriteAttributeString("set", enumValue.SetId.ToString(CultureInfo.InvariantCulture));
                wrtr.WriteString(enumValue.ElementId.ToString(CultureInfo.InvariantCulture));
                wrtr.WriteEndElement();
                return;
            }
            string name = PrimitiveName(value);
            if (name != null)
            {
                // Booleans are written lowercase because Convert.ToString gives "True"/"False";
                // other primitives use invariant culture, so 1.5 stays "1.5".
                wrtr.WriteElementString(name, value is bool ? ((bool)value ? "true" : "false")
                    : Convert.ToString(value, CultureInfo.InvariantCulture));
                return;
            }
            var bytes = value as byte[];
            if (bytes != null)
            {
                // BitConverter gives "0A-FF"; dropping the dashes yields "0AFF", which the
                // hexBinary case of DeserializeGarvevexValue splits back into two-character pairs.
                wrtr.WriteElementString("hexBinary", BitConverter.ToString(bytes).Replace("-", string.Empty));
                return;
            }
            // Arrays of reference types such as string[] also match here through array covariance;
            // arrays of value types other than byte fall through to XmlSerializer.
            var array = value as object[];
            if (array != null)
            {
                wrtr.WriteStartElement("array");
                foreach (object item in array)
                    SerializeGarvevexValue(item, wrtr);
                wrtr.WriteEndElement();
                return;
            }
            var serializer = new XmlSerializer(value.GetType());
            var ns = new XmlSerializerNamespaces();
            // Mapping the empty prefix to the empty namespace keeps XmlSerializer from adding
            // xmlns:xsi and xmlns:xsd attributes to the element.
            ns.Add(string.Empty, string.Empty);
            serializer.Serialize(wrtr, value, ns);
        }

        /// <summary>
        /// Maps a primitive to its element name in the order tested, with int written as "long";
        /// any other type gives null so the caller tries the next rule.
        /// </summary>
        private static string PrimitiveName(object value)
        {
            if (value is string) return "string";
            if (value is bool) return "boolean";
            if (value is byte) return "unsignedByte";
            if (value is ushort) return "unsignedShort";
            if (value is uint) return "unsignedLong";
            if (value is ulong) return "unsignedLong";
            if (value is short) return "short";
            if (value is int) return "long";
            if (value is long) return "long";
            if (value is float) return "float";
            if (value is double) return "double";
            return null;
        }

        /// <summary>
        /// Element name to value type, built once on first use by ValueTypes.
        /// </summary>
        private static Dictionary<string, Type> valueTypes;

        private static Dictionary<string, Type> ValueTypes
        {
            get
            {
                if (valueTypes == null)
                {
                    var table = new Dictionary<string, Type>();
                    // Scans only the assembly that holds CustomSerializableObject, and only
                    // attributes declared directly on a type, not inherited ones.
                    foreach (Type type in typeof(CustomSerializableObject).Assembly.GetTypes())
                    {
                        var attr = (GarvevexSerializableValueAttribute)Attribute.GetCustomAttribute(type, typeof(GarvevexSerializableValueAttribute), false);
                        if (attr != null)
                            foreach (string n in attr.Names)
                                if (!table.ContainsKey(n)) table.Add(n, type);
                    }
                    valueTypes = table;
                }
                return valueTypes;
            }
        }

        /// <summary>
        /// Reads the value element the reader stands on and leaves the reader after it.
        /// </summary>
        public static object DeserializeGarvevexValue(XmlReader rdr)
        {
            // Skips whitespace and comments; anything other than a start element cannot be a
            // value.
            rdr.MoveToContent();
            if (rdr.NodeType != XmlNodeType.Element)
                throw new XmlException("A value element is expected.");
            string name = rdr.LocalName;
            // Built-in names are matched before the type table, so a registered type cannot take
            // over one of these names.
            switch (name)
            {
                case "string": return rdr.ReadElementContentAsString();
                case "boolean":
                    {
                        string text = rdr.ReadElementContentAsString().Trim();
                        // Only "1" or "true" in any letter case gives true; "0", "false" or any
                        // other text gives false.
                        return text == "1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
                    }
                case "unsignedByte": return byte.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "unsignedShort": return ushort.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "unsignedLong": return uint.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "short": return short.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "long": return int.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "float": return float.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "double": return double.Parse(rdr.ReadElementContentAsString(), CultureInfo.InvariantCulture);
                case "hexBinary":
                    {
                        string hex = rdr.ReadElementContentAsString().Trim();
                        // Two characters make one byte, so "0AFF" gives { 0x0A, 0xFF }; an odd
                        // trailing character is left unread.
                        var bytes = new byte[hex.Length / 2];
                        for (int i = 0; i < bytes.Length; i++)
                            bytes[i] = byte.Parse(hex.Substring(2 * i, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                        return bytes;
                    }
                case "array":
                    // Array items are read without wrapper elements.
                    return ReadChildren(rdr, null).ToArray();
                case "none":
                    // Skip moves past the whole element, so the caller's next read starts after
                    // it.
                    rdr.Skip();
                    return null;
            }
            Type type;
            if (ValueTypes.TryGetValue(name, out type))
            {
                // Looks for a static Deserialize(XmlReader), public or not, on the registered
                // type.
                MethodInfo deserialize = type.GetMethod("Deserialize", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static,
                    null, new[] { typeof(XmlReader) }, null);
                if (deserialize != null)
                {
                    try
                    {
                        return deserialize.Invoke(null, new object[] { rdr });
                    }
                    catch (TargetInvocationException e)
                    {
                        // Rethrows the exception raised inside Deserialize so callers see the
                        // parse error itself rather than the reflection wrapper.
                        throw e.InnerException;
                    }
                }
                // Without a Deserialize method, XmlSerializer reads the type with the element name
                // as its root.
                return new XmlSerializer(type, new XmlRootAttribute(name)).Deserialize(rdr);
            }
            throw new XmlException("Unknown value element <" + name + ">.");
        }

        /// <summary>
        /// Reads the child values of the element the reader stands on; with a wrapper name, each
        /// child value sits in its own wrapper element (listElement, structElement).
        /// </summary>
        internal static List<object> ReadChildren(XmlReader rdr, string wrapper)
        {
            var values = new List<object>();
            // An empty element such as <array/> has no end tag, so one Read passes it and the list
            // is empty.
            if (rdr.IsEmptyElement)
            {
                rdr.Read();
                return values;
            }
            rdr.Read();
            rdr.MoveToContent();
            // Reads child elements until the parent's end tag comes up.
            while (rdr.NodeType == XmlNodeType.Element)
            {
                if (wrapper != null && rdr.LocalName == wrapper)
                {
                    // An empty wrapper stands for a null value.
                    if (rdr.IsEmptyElement)
                    {
                        values.Add(null);
                        rdr.Read();
                    }
                    else
                    {
                        rdr.Read();
                        rdr.MoveToContent();
                        // A wrapper holding no element, only an end tag, also gives null.
                        values.Add(rdr.NodeType == XmlNodeType.Element ? DeserializeGarvevexValue(rdr) : null);
                        rdr.MoveToContent();
                        // Closes the wrapper so the loop resumes at the next sibling.
                        rdr.ReadEndElement();
                    }
                }
                else
                {
                    // Children not named as the wrapper are read directly even when a wrapper is
                    // given; for example,
                    // <list><listElement><string>a</string></listElement><listElement/></list>
                    // read with wrapper "listElement" gives ["a", null].
                    values.Add(DeserializeGarvevexValue(rdr));
                }
                rdr.MoveToContent();
            }
            // Consumes the parent's end tag, leaving the reader after the whole element as
            // DeserializeGarvevexValue expects.
            rdr.ReadEndElement();
            return values;
        }

        /// <summary>Writes values, each in its own wrapper element when one is named.</summary>
        internal static void WriteChildren(XmlWriter wrtr, string element, string wrapper, IEnumerable values)
        {
            wrtr.WriteStartElement(element);
            foreach (object value in values)
            {
                // Each value gets its own wrapper; a null value leaves it empty, which
                // ReadChildren turns back into null.
                if (wrapper != null) wrtr.WriteStartElement(wrapper);
                SerializeGarvevexValue(value, wrtr);
                if (wrapper != null) wrtr.WriteEndElement();
            }
            wrtr.WriteEndElement();
        }
    }
}
