/*
 * Holds eight switches for how a time value is shown and which of its parts may be left out. It
 * converts them between several forms: a TimeFlags bit set, XML attributes, an eight-character 0/1
 * string, a BitString and a BACnet sequence of eight booleans. The fields are the only state;
 * TimeFlags and ToBitString are computed from them on demand. Every conversion handles the eight
 * values in the same order, display hour through allow-no-fraction-second, and Encode and Decode
 * rely on that order to round-trip.
 */
using System.Xml.Serialization;
using System.ComponentModel;
using System.Text;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    [XmlType(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class uniquePropTimeProp
    {
        public uniquePropTimeProp()
        {
        }

        /// <summary>
        /// Unpacks each flag into its own boolean. A flag that is not set yields false, so flags of
        /// 0 turn every switch off, including those that default to true.
        /// </summary>
        public uniquePropTimeProp(TimeFlags flags)
            : this((flags & TimeFlags.DisplayHour) != 0,
                    (flags & TimeFlags.DisplayMinute) != 0,
                    (flags & TimeFlags.DisplaySecond) != 0,
                    (flags & TimeFlags.DisplayFractSecond) != 0,
                    (flags & TimeFlags.AllowNoHour) != 0,
                    (flags & TimeFlags.AllowNoMinute) != 0,
                    (flags & TimeFlags.AllowNoSecond) != 0,
                    (flags & TimeFlags.AllowNoFractSecond) != 0)
        {
             
        }

        /// <summary>
        /// Private; reached from the TimeFlags constructor and from Decode, with parameters in the
        /// same order that Encode writes them.
        /// </summary>
        private uniquePropTimeProp(bool displayHour,
            bool displayMinute,
            bool displaySecond,
            bool displayFractSecond,
            bool allowNoHour,
            bool allowNoMinute,
            bool allowNoSecond,
            bool allowNoFractSecond)
        {
            this.displayHour = displayHour;
            this.displayMinute = displayMinute;
            this.displaySecond = displaySecond;
            this.displayFractSecond = displayFractSecond;
            this.allowNoHour = allowNoHour;
            this.allowNoMinute = allowNoMinute;
            this.allowNoSecond = allowNoSecond;
            this.allowNoFractSecond = allowNoFractSecond;
        }

        /// <summary>
        /// Field-by-field equality of all eight switches; a null argument throws
        /// NullReferenceException.
        /// </summary>
        public static bool Compare(uniquePropTimeProp prop1, uniquePropTimeProp prop2)
        {
            return prop1.displayHour == prop2.displayHour &&
                   prop1.displayMinute == prop2.displayMinute &&
                   prop1.displaySecond == prop2.displaySecond &&
                   prop1.displayFractSecond == prop2.displayFractSecond &&
                   prop1.allowNoHour == prop2.allowNoHour &&
                   prop1.allowNoMinute == prop2.allowNoMinute &&
                   prop1.allowNoSecond == prop2.allowNoSecond &&
                   prop1.allowNoFractSecond == prop2.allowNoFractSecond;
        }

        public override string ToString()
        {
            // One character per switch in field order; the default field values produce
            // "11100001".
            StringBuilder result = new StringBuilder(8);
            result.Append(displayHour ? "1" : "0");
            result.Append(displayMinute ? "1" : "0");
            result.Append(displaySecond ? "1" : "0");
            result.Append(displayFractSecond ? "1" : "0");
            result.Append(allowNoHour ? "1" : "0");
            result.Append(allowNoMinute ? "1" : "0");
            result.Append(allowNoSecond ? "1" : "0");
            result.Append(allowNoFractSecond ? "1" : "0");

            return result.ToString();
        }

        /// <summary>
        /// XmlIgnore because the same information is already serialized through the eight
        /// attributes.
        /// </summary>
        [XmlIgnore]
        public TimeFlags TimeFlags
        {
            get
            {
                // Rebuilt from the fields on each read. Example with the defaults: DisplayHour |
                // DisplayMinute | DisplaySecond | AllowNoFractSecond.
                TimeFlags flags = 0;
                if (this.displayHour) flags |= TimeFlags.DisplayHour;
                if (this.displayMinute) flags |= TimeFlags.DisplayMinute;
                if (this.displaySecond) flags |= TimeFlags.DisplaySecond;
                if (this.displayFractSecond) flags |= TimeFlags.DisplayFractSecond;
                if (this.allowNoHour) flags |= TimeFlags.AllowNoHour;
                if (this.allowNoMinute) flags |= TimeFlags.AllowNoMinute;
                if (this.allowNoSecond) flags |= TimeFlags.AllowNoSecond;
                if (this.allowNoFractSecond) flags |= TimeFlags.AllowNoFractSecond;
                return flags;
            }
        }

        public BitString ToBitString()
        {
            // The flags are cast to a byte, so only their low eight bits reach the BitString.
            return new BitString((byte)this.TimeFlags);
        }


        /// <summary>
        /// DefaultValue matches the initializer. XmlSerializer omits an attribute equal to it, and
        /// a missing attribute keeps the initializer value on read, so the two must be changed
        /// together.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(true)]
        public bool displayHour = true;
        [XmlAttribute]
        [DefaultValue(true)]
        public bool displayMinute = true;
        [XmlAttribute]
        [DefaultValue(true)]
        public bool displaySecond = true;
        [XmlAttribute]
        [DefaultValue(false)]
        public bool displayFractSecond = false;
        [XmlAttribute]
        [DefaultValue(false)]
        public bool allowNoHour = false;
        [XmlAttribute]
        [DefaultValue(false)]
        public bool allowNoMinute = false;
        [XmlAttribute]
        [DefaultValue(false)]
        public bool allowNoSecond = false;
        [XmlAttribute]
        [DefaultValue(true)]
        public bool allowNoFractSecond = true;

        #region BACnet Encoding/Decoding

        /// <summary>
        /// Eight application-tagged booleans in field order with no enclosing tag; Decode reads
        /// them back in the same order.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteBooleanAP(displayHour);
            writer.WriteBooleanAP(displayMinute);
            writer.WriteBooleanAP(displaySecond);
            writer.WriteBooleanAP(displayFractSecond);
            writer.WriteBooleanAP(allowNoHour);
            writer.WriteBooleanAP(allowNoMinute);
            writer.WriteBooleanAP(allowNoSecond);
            writer.WriteBooleanAP(allowNoFractSecond);
        }

        public static uniquePropTimeProp Decode(BACnetReader reader)
        {
            bool displayHour = reader.ReadBooleanAP();
            bool displayMinute = reader.ReadBooleanAP();
            bool displaySecond = reader.ReadBooleanAP();
            bool displayFractSecond = reader.ReadBooleanAP();
            bool allowNoHour = reader.ReadBooleanAP();
            bool allowNoMinute = reader.ReadBooleanAP();
            bool allowNoSecond = reader.ReadBooleanAP();
            bool allowNoFractSecond = reader.ReadBooleanAP();

            return new uniquePropTimeProp(displayHour, displayMinute, displaySecond, displayFractSecond,
                allowNoHour, allowNoMinute, allowNoSecond, allowNoFractSecond);
        }

        #endregion
    }
}
