using System;
using System.IO;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Holds an enum value (set, element id or text) as an XmlEnum in the member e, written as an
    /// inner &lt;enum&gt; element.
    /// </summary>
    [Serializable]
    public class EnumWrapper
    {
        /// <summary>The enum sets of the audit entries.</summary>
        public enum EnumEditedTitles : ushort
        {
            AE_SEQ = 65000,
            AE_SUBSYSTEMS = 65001,
            AE_USER = 65002,
        }

        // Enum set ids (as in 011's EnumSet) of the enums that the typed constructors wrap.
        private const ushort CommandIdSet = 504;
        private const ushort StatusSet = 516;

        [XmlElement("enum")]
        public XmlEnum e;

        public EnumWrapper()
        {
        }

        public EnumWrapper(XmlEnum e)
        {
            this.e = e;
        }

        public EnumWrapper(ushort set, ushort value)
            : this(new XmlEnum(set, value))
        {
        }

        public EnumWrapper(string text)
            : this(new XmlEnum(text))
        {
        }

        public EnumWrapper(Status status)
            : this(StatusSet, (ushort)status)
        {
        }

        public EnumWrapper(CommandId commandId)
            : this(CommandIdSet, (ushort)commandId)
        {
        }

        /// <summary>Writes a presence flag, then the enum.</summary>
        public static void Save(EnumWrapper wrapper, BinaryWriter writer)
        {
            bool present = wrapper != null && wrapper.e != null;
            writer.Write(present);
            if (present)
            {
                wrapper.e.Save(writer);
            }
        }

        /// <summary>Reads what Save wrote; null when Save had no enum.</summary>
        public static EnumWrapper Restore(BinaryReader reader)
        {
            if (!reader.ReadBoolean())
            {
                return null;
            }

            var e = new XmlEnum();
            e.Restore(reader);
            return new EnumWrapper(e);
        }
    }
}
