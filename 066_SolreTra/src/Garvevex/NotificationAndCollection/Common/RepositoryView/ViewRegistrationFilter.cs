/*
 * Holds one view registration filter: a numeric filter type paired with a value that may be a
 * string, bool, uint, DateTime, a list of strings or uints, or BACnet values. Encode writes the
 * pair inside a FilterTag constructed element and picks a context tag from the value's runtime
 * type. Decode reads the pair back by peeking at that tag, so the tag constants must stay in step
 * between the two. BACnetMaxSize estimates the buffer an encoding needs, IsEqualTo compares two
 * filters with type-aware value checks, and ToString and ToXml render the pair as XML attributes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Security;
using System.Text;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
    /// <summary>
    /// The class that represents ViewRegistrationFilter.
    /// </summary>
    /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/*'/>
    public class ViewRegistrationFilter
    {
        /// <summary>
        /// Exception that is thrown in for invalid data types according to the BACnet specification.
        /// </summary>
        private const string BacnetCodecException = "Data type not supported by BACnet codec.";
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Type/*'/>
        private uint type;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Value/*'/>
        private object val;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/IndentChar/*'/>
        private const char IndentChar = ' ';  // Used for ToString() indent.

        // BACnet tag values.
        private const byte FilterTag = 0;
        /// <summary>
        /// Context tags that mark which kind of value follows the filter type; Encode picks one
        /// from the value's runtime type and Decode's switch maps it back, so each number here must
        /// mean the same thing in both directions.
        /// </summary>
        private const byte StringTag = 1;
        private const byte BooleanTag = 2;
        private const byte UnsignedTag = 3;
        private const byte DateTimeTag = 4;
        private const byte UnsignedListTag = 5;
        private const byte StringListTag = 6;
        private const byte AnyTag = 7;
       
        // Max size of fixed-sized elements in bytes.
        private const int MaxFixedSize = 7; // Opening tag = 1, type = 5, closing tag = 1

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/ctor/*'/>
        /// <param name="type">The filter type.</param>
        /// <param name="val">The value against which the filter is applied.</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public ViewRegistrationFilter(uint type, object val)
        {
            // The value is stored unchecked; its runtime type only matters later, when Encode,
            // Compare or BACnetMaxSize branch on it and reject or estimate unsupported kinds.
            this.type = type;
            this.val = val;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/ctorParams/*'/>
        public ViewRegistrationFilter() {}

//------------------------
// Properties
//------------------------

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Type/*'/>
        public uint Type
        {
            get { return type; }
            set { type = value; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Value/*'/>
        public object Value
        {
            get { return val; }
            set { val = value; }
        }

//------------------------
// Methods
//------------------------

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/ToString/*'/>
        /// <returns>The XML attribute string version of this class.</returns>
        public override string ToString()
        {           
            string str;
            // Lists are rendered as one comma-separated attribute with each element escaped for
            // XML; for example a list of "a" and "b&c" with type 6 gives Type="6"
            // Value="a,b&amp;c".
            if (val is IList)
            {
                IList list = (IList)val;
                var sb = new StringBuilder();
                for (int i = 0; i < list.Count; i++)
                {
                    sb.Append(SecurityElement.Escape(list[i].ToString()) + ",");
                }
                str = string.Format("Type=\"{0}\" Value=", type.ToString());
                // The builder ends with a trailing comma, so only the first Length-1 characters
                // are used; when the list is empty, no quoted value is appended at all.
                if (sb.Length > 0)
                    str += "\"" + sb.ToString(0,sb.Length-1) + "\"";
            }
            else
            {
                // A non-list value goes through its own ToString and then SecurityElement.Escape,
                // so quotes, ampersands and angle brackets become XML entities inside the
                // attribute.
                str = string.Format("Type=\"{0}\" Value=\"{1}\"", type.ToString(), SecurityElement.Escape(val.ToString()));
            }
            return str;       
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/ToXml/*'/>
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/IndentChar/*'/>
        public string ToXml()
        {
            return ToXml(0);
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/ToXml/*'/>
        public string ToXml(int indent)
        {           
            var sb = new StringBuilder(); 
            // Prefixes indent spaces; ToXml(2) on a filter of type 3 with value "x" yields two
            // spaces, then <ViewRegistrationFilter Type="3" Value="x"/> and a CRLF.
            sb.Append(IndentChar, indent);
            sb.Append("<ViewRegistrationFilter ");
            sb.Append(ToString());
            sb.Append("/>\r\n");
            return sb.ToString();           
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/IsEqualTo/*'/>
        /// <param name="filter">A filter.</param>
        /// <returns>True if this == <paramref name="filter"/>, otherwise false.</returns>
        public bool IsEqualTo(ViewRegistrationFilter filter)
        {
            // Check type; they must be euqal.
            if (filter != null)
            {
                // A null filter falls through to false; otherwise differing types settle the
                // result before any value is examined.
                if (this.Type != filter.Type)
                    return false;

                // Check values

                // If both are IList, Make sure they have the same count, then
                // check each value for equality --> call Compare(value)
                if (this.Value is IList && filter.Value is IList)
                {
                  IList thisList = (IList)this.Value;
                  IList thatList = (IList)filter.Value;

                  // Lists are equal only with the same length and pairwise equal elements in the
                  // same order, so {1,2} and {2,1} differ.
                  if (thisList.Count != thatList.Count)
                      return false;
                  for (int i = 0; i < thisList.Count; ++i)
                  {
                      if (!Compare(thisList[i], thatList[i]))
                          return false;
                  }
                  return true;
                }
                // If one is IList and the other isn't  --> return false
                else if (this.Value is IList || filter.Value is IList)
                {
                    return false;
                }
                else // Compare
                {
                    return Compare(this.Value, filter.Value);
                }
            }
            return false;
        }

        // Helper function that actually casts (based on type) and compares the given parameters.
        private static bool Compare(object lhs, object rhs)
        {
            // compare by result          
            if (lhs is string)
                return (string)lhs == (string)rhs;
            // Each branch is picked by the left operand's runtime type, and the right operand is
            // cast to that same type.
            if (lhs is bool)
                return (bool)lhs == (bool)rhs;
            if (lhs is uint)
                return (uint)lhs == (uint)rhs;
            if (lhs is DateTime)
            {
                // Dates match down to the hundredth of a second, the precision Decode rebuilds
                // from a BACnet time: 12:00:00.423 and 12:00:00.429 both give 42 and compare
                // equal, while .419 gives 41 and does not.
                DateTime dtLhs = (DateTime)lhs;
                DateTime dtRhs = (DateTime)rhs;
                // No need to compare milliseconds...
                return dtLhs.Year == dtRhs.Year &&
                        dtLhs.Month == dtRhs.Month &&
                        dtLhs.Day == dtRhs.Day &&
                        dtLhs.Hour == dtRhs.Hour &&
                        dtLhs.Minute == dtRhs.Minute &&
                        dtLhs.Second == dtRhs.Second &&
                        (dtLhs.Millisecond/10) == (dtRhs.Millisecond/10);
            }
            // Values of any other kind, including a BACnetValue or any unknown object, end in an
            // ApplicationException rather than a false result.
            throw new ApplicationException(BacnetCodecException);
        }

//------------------------
// BACnet Encoders/Decoders
//------------------------
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/BACnetMaxSize/*'/>
        public int BACnetMaxSize
        {
            get
            {
                // Starts from the 7 bytes of filter tags and type, then adds a per-kind estimate,
                // testing the value in the same order Encode does.
                int max = MaxFixedSize;
                if (val is string)
                {
                    max += TaggedValue.CalculateSize((string)val);
                }
                else if (val is bool)
                {
                    max += 2; // 1 = type(1) + value 1 (bool)
                }
                else if (val is uint)
                {
                    max += 5; // 5 = type(1) + value (max 4)
                }
                else if (val is DateTime)
                {
                    // A DateTime is written as a date and a time, budgeted 5 bytes each, so a date
                    // filter totals 7 + 10 = 17 bytes.
                    max += 5; // date
                    max += 5; // time
                }
                else if (val is IList)
                {
                    IList list = (IList)val;
                    // An empty list adds nothing, just as Encode writes no value for it; otherwise
                    // the first element decides how every element is sized, e.g. three uints give
                    // 7 + 3 × 5 = 22 bytes.
                    if (list.Count > 0)
                    {
                        if (list[0] is string)
                        {
                            for (int i = 0; i < list.Count; i++)
                            {
                                max += TaggedValue.CalculateSize((string)list[i]);
                            }
                        }
                        else if (list[0] is uint)
                        {
                            for (int i = 0; i < list.Count; i++)
                            {
                                max += 5; // 5 = type(1) + value (max 4)
                            }
                        }
                        else
                        {
                            // Lists of other elements, such as BACnet values, get a flat 100-byte
                            // allowance whatever their length.
                            max += 100; // Guess if not certain type.
                        }
                    }
                }
                else
                {
                    // Single values of other kinds, including a BACnetValue, get the same flat
                    // 100-byte allowance.
                    max += 100; // Guess if not certain type.
                }
                return max;
            }
        }        
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Encode/*'/>
        /// <seealso cref="M:SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter.BACnetMaxSize"/>
        public void Encode(BACnetWriter writer)
        {
            // Encode the filter.
            writer.WriteOpenCS(FilterTag);
            // The filter type goes first as an application-tagged unsigned, and Decode reads it
            // back before peeking at the value's tag.
            writer.WriteUnsignedAP(Type);

            // Encode the filter value by checking the underlying type.
            if (val is string)
            {
                writer.WriteStringCS((string)val, StringTag);
            }
            else if (val is bool)
            {
                writer.WriteBooleanCS((bool)val, BooleanTag);
            }
            else if (val is uint)
            {
                writer.WriteUnsignedCS((uint)val, UnsignedTag);
            }
            else if (val is DateTime)
            {
                // The DateTime is split into a BACnet date and time and wrapped in DateTimeTag, so
                // Decode can tell it apart from the other value kinds.
                DateTime dateAndTime = (DateTime)val;
                BACnetDate date = new BACnetDate(dateAndTime);
                BACnetTime time = new BACnetTime(dateAndTime);

                writer.WriteOpenCS(DateTimeTag);
                writer.WriteDateAP(date);
                writer.WriteTimeAP(time);
                writer.WriteCloseCS(DateTimeTag);
            }
            else if (val is IList)
            {
                IList list = (IList)val;
                if (list.Count > 0)
                {
                    // This is needed because IList.Count
                    // may be 0, thus we would not know
                    // what type of list is being passed in.
                    if (list[0] is string)
                    {
                        writer.WriteOpenCS(StringListTag);
                        for (int i = 0; i < list.Count; i++)
                        {
                            writer.WriteStringAP((string)list[i]);
                        }
                        writer.WriteCloseCS(StringListTag);
                    }
                    else if (list[0] is uint)
                    {
                        writer.WriteOpenCS(UnsignedListTag);
                        for (int i = 0; i < list.Count; i++)
                        {
                            writer.WriteUnsignedAP((uint)list[i]);
                        }
                        writer.WriteCloseCS(UnsignedListTag);
                    }
                    else
                    {
                        // Any other list is expected to hold BACnet values.
                        var value = BACnetValue.FromList((IList<BACnetValue>)list);
                        writer.WriteAnyCS(value, AnyTag);
                    }
                }
            }
            else if (val is BACnetValue)
            {
                // A single BACnetValue is written under the same AnyTag as a list of them, so
                // Decode returns whatever ReadAnyCS yields for either.
                writer.WriteAnyCS((BACnetValue)val, AnyTag);
            }
            else
            {
                // Any other value kind aborts the encoding after the opening FilterTag and the
                // type have already been written to the writer.
                throw new ApplicationException(BacnetCodecException);
            }

            // This closing FilterTag pairs with the opening one written at the start, so the
            // reader can find where the filter ends.
            writer.WriteCloseCS(FilterTag);
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter"]/Decode/*'/>
        /// <seealso cref="M:SolreTra.Garvevex.NotificationAndCollection.Common.ViewRegistrationFilter.BACnetMaxSize"/>
        public void Decode(BACnetReader reader)
        {
            BACnetDate tmpDate;
            BACnetTime tmpTime;
            ArrayList arrayList;

            // Decoding mirrors Encode step by step: open FilterTag, unsigned type, one tagged
            // value, close FilterTag.
            reader.ReadOpenTag(FilterTag);
            type = reader.ReadUnsignedAP();

            /* Determine value's type and decode accordingly. */
            byte tag = reader.PeekAtTagNumber();
            // PeekAtTagNumber leaves the tag unread, so each case reads it again with its own tag;
            // a tag number not listed here leaves val as it was.
            switch (tag)
            {
                case StringTag:
                    val = reader.ReadStringCS(StringTag);
                    break;
                case BooleanTag:
                    val = reader.ReadBooleanCS(BooleanTag);
                    break;
                case UnsignedTag:
                    val = reader.ReadUnsignedCS(UnsignedTag);
                    break;
                case DateTimeTag:
                    reader.ReadOpenTag(DateTimeTag);
                    tmpDate = reader.ReadDateAP();
                    tmpTime = reader.ReadTimeAP();
                    // The decoded year field is offset by 1900 and hundredths are scaled to
                    // milliseconds, so a Hundredth of 42 becomes 420 ms.
                    val = new DateTime(
                            Convert.ToInt32(tmpDate.Year) + 1900, 
                            Convert.ToInt32(tmpDate.Month), 
                            Convert.ToInt32(tmpDate.DayOfMonth),
                            Convert.ToInt32(tmpTime.Hour),
                            Convert.ToInt32(tmpTime.Minute),
                            Convert.ToInt32(tmpTime.Second),
                            Convert.ToInt32(tmpTime.Hundredth) * 10);
                    reader.ReadCloseTag(DateTimeTag);
                    break;
                case StringListTag:
                    reader.ReadOpenTag(StringListTag);
                    arrayList = new ArrayList();
                    // Elements are read until the closing tag appears, so any count, including
                    // zero, is accepted.
                    while (!reader.PeekForClose())
                    {
                        arrayList.Add(reader.ReadStringAP());
                    }
                    reader.ReadCloseTag(StringListTag);
                    // The list becomes a string[], which is still an IList, so ToString, IsEqualTo
                    // and Encode treat it as a list.
                    val = arrayList.ToArray(System.Type.GetType("System.String"));
                    break;
                case UnsignedListTag:
                    reader.ReadOpenTag(UnsignedListTag);
                    arrayList = new ArrayList();
                    while (!reader.PeekForClose())
                    {
                        arrayList.Add(reader.ReadUnsignedAP());
                    }
                    reader.ReadCloseTag(UnsignedListTag);
                    // Likewise this becomes a uint[], whose elements Compare and Encode handle as
                    // uint.
                    val = arrayList.ToArray(System.Type.GetType("System.UInt32"));
                    break;
                case AnyTag:
                    // Any other encoded value comes back as whatever ReadAnyCS returns, not as a
                    // list.
                    val = reader.ReadAnyCS(AnyTag);
                    break;
            }
            
            reader.ReadCloseTag(FilterTag);
        }
    }
}
