/*
 * Holds an enumeration value made of an optional set id, kept as a decimal string, optional text
 * and a 16-bit value. It converts these fields to and from XML, a binary stream and a BACnet
 * encoding. Save and Restore must use the same field order: set, text, then Value.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using System.Xml;

using SolreTra.Garvevex.BACnet;

#pragma warning disable 1591

namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
	[System.SerializableAttribute]
	[System.Xml.Serialization.XmlTypeAttribute("enum", Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
	[System.Xml.Serialization.XmlRootAttribute("enum", Namespace="http://solretra.com/GarvevexIII/2002/3/Core", IsNullable=true)]
	public sealed class XmlEnum {
		[System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
		public string set;
		[System.Xml.Serialization.XmlAttributeAttribute()]
		public string text;
		[System.Xml.Serialization.XmlTextAttribute()]
		public ushort Value;

		private const string NULL_INDICATOR= "*NULL*";

		/// <summary>Enum set ids of the sets that callers name (no number for them is in the repo).</summary>
		public enum Types : uint {
			ObjectCategory = 65003,
		}

		public XmlEnum() {}
		
		public XmlEnum(uint Set, ushort Id) {
			// Set is either a 16-bit id or UInt32.MaxValue, which means no set and is stored as
			// null; for example, 70000 throws.
			if (Set > UInt16.MaxValue && Set != UInt32.MaxValue)
				throw new ArgumentOutOfRangeException("set must be a valid UInt16 or the special value UInt32.MaxValue, it was "+Set);

			if (Set == UInt32.MaxValue) {
				set= null;
			} else {
				set= Convert.ToString(Set);
			}
			Value= Id;
		}
		public XmlEnum(string enumText) {
			text= enumText;
		}
		
		/// <summary>
		/// Null strings are written as the marker because BinaryWriter.Write(string) rejects null;
		/// Restore turns the marker back into null.
		/// </summary>
		public void Save(BinaryWriter writer) {
			if (set == null)
				writer.Write(NULL_INDICATOR);
			else
				writer.Write(set);
			if (text == null)
				writer.Write(NULL_INDICATOR);
			else
				writer.Write(text);
			writer.Write(Value);
		}
		
		public void Restore(BinaryReader reader) {
			set= reader.ReadString();
			if (set == NULL_INDICATOR)
				set= null;
			text= reader.ReadString();
			if (text == NULL_INDICATOR)
				text= null;
			Value= reader.ReadUInt16();
		}
		
		public void ReadXml(System.Xml.XmlReader reader) {
			reader.MoveToContent();
			set= reader.GetAttribute("set");
			text= reader.GetAttribute("text");
			// This must be read before ReadStartElement moves past the element; an empty <enum/>
			// has no text, so Value becomes 0 and there is no end tag to read.
			bool  nullVal= reader.IsEmptyElement;
			reader.ReadStartElement("enum");
			if (nullVal) {
				Value= 0;
			} else {
				Value= UInt16.Parse(reader.ReadString());
				reader.ReadEndElement();
			}
		}
		
		public static bool Compare(XmlEnum enum1, XmlEnum enum2) {
			if (enum1 == null && enum2 == null)
				return true;
			if (enum1 == null || enum2 == null)
				return false;
			// String != compares contents, so equal sets given as separate strings still match.
			if (enum1.set != enum2.set)
				return false;
			if (enum1.Value != enum2.Value)
				return false;
			if (enum1.text != enum2.text)
				return false;
			return true;
		}


		public void Encode(BACnetWriter writer) {
			writer.WriteEnumAP(Value);
			// A missing set is sent as UInt32.MaxValue, which Decode passes to the constructor to
			// restore null.
			if (set == null)
				writer.WriteEnumAP(UInt32.MaxValue);
			else
				writer.WriteEnumAP(UInt16.Parse(set));
		}
		public static XmlEnum Decode(BACnetReader reader) {
			ushort value = reader.ReadEnum16AP();
			uint set= reader.ReadEnumAP();
			return new XmlEnum(set, value);
		}
	}
}
#pragma warning restore 1591
