using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DataTypes.Serializers;
using SolreTra.Tools.Useful.Extensions;

using System;
using System.Text;

namespace SolreTra.Tools.Garvevex.DataTypes.Serializers
{
    /// <summary>
    /// <see cref="IDataTypeVisitor"/> that produces the string encodings of the data types.
    /// </summary>
    public class DefaultDataTypeTextSerializer : IDataTypeVisitor
    {
        /// <summary>
        /// Gets the <see cref="StringBuilder"/> that holds the serialized input.
        /// </summary>
        public StringBuilder Builder { get; } = new StringBuilder();

        /// <summary>
        /// Converts the stored value to a <see cref="string"/>.
        /// </summary>
        /// <returns>The <see cref="string"/> representation of types stored in this object.</returns>
        public string Build() => this.Builder.ToString();
        
        /// <summary>
        /// Clears all stored data, allowing this instance to be reused.
        /// </summary>
        public void Clear() => this.Builder.Clear();

        /// <summary>
        /// Handles the <see cref="BACoid"/> element.
        /// </summary>
        /// <param name="value">The <see cref="BACoid"/> instance to be processed.</param>
        public void Visit(BACoid value)
        {
            // Reference-type elements are checked before use, so a null element throws before
            // anything is appended and the buffer keeps its earlier content.
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // Written as class, a ':' and then instance, so class 8 and instance 1 give "8:1".
            this.Builder.Append(value.Class.AsString())
                .Append(':')
                .Append(value.Instance.AsString());
        }

        /// <summary>
        /// Handles the <see cref="BitString"/> element.
        /// </summary>
        /// <param name="value">The <see cref="BitString"/> instance to be processed.</param>
        public void Visit(BitString value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            if (value.Set.HasValue)
            {
                this.Builder.Append(value.Set.Value.AsString());
                // The extra one reserves room for the ':' separator on top of one character per
                // bit, after the set text is already appended.
                this.Builder.EnsureCapacity(this.Builder.Length + value.Count + 1);
                this.Builder.Append(':');
            }
            else
            {
                // Without a set there is no separator, so only one character per bit is reserved.
                this.Builder.EnsureCapacity(this.Builder.Length + value.Count);
            }

            // Bits are written as '0' and '1' in enumeration order; a set of 3 with bits true,
            // false, true appends "3:101".
            foreach (var bit in value)
                this.Builder.Append(bit ? '1' : '0');
        }

        /// <summary>
        /// Handles the <see cref="Boolean"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Boolean"/> instance to be processed.</param>
        public void Visit(Boolean value) => this.Builder.Append(value.Value.AsString());

        /// <summary>
        /// Handles the <see cref="Date"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Date"/> instance to be processed.</param>
        public void Visit(Date value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // An unknown year is written as "*", so every date has four dot-separated parts: a
            // date with only the year unknown reads "*.5.12.3".
            if (value.Year.HasValue)
                this.Builder.Append(value.Year.Value.AsString());
            else
                this.Builder.Append('*');
            // The separator follows each part, whether or not that part was known, so the field
            // positions never shift.
            this.Builder.Append('.');

            // Month, day and day of week use their Any member as the unknown marker rather than a
            // missing value, so they are compared to it instead of tested with HasValue.
            if (value.Month.Equals(Month.Any))
                this.Builder.Append('*');
            else
                this.Builder.Append(((Byte)value.Month).AsString());
            this.Builder.Append('.');

            if (value.Day.Equals(Day.Any))
                this.Builder.Append('*');
            else
                this.Builder.Append(((Byte)value.Day).AsString());
            this.Builder.Append('.');

            if (value.DayOfWeek.Equals(DayOfWeek.Any))
                this.Builder.Append('*');
            else
                this.Builder.Append(((Byte)value.DayOfWeek).AsString());
        }

        /// <summary>
        /// Handles the <see cref="Double"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Double"/> instance to be processed.</param>
        public void Visit(Double value) => this.Builder.Append(value.Value.ToRoundtripableString());
        
        /// <summary>
        /// Handles the <see cref="EnumMember"/> element.
        /// </summary>
        /// <param name="value">The <see cref="EnumMember"/> instance to be processed.</param>
        public void Visit(EnumMember value)
        {
            // Adds the set and a ':' only when a set is present, so a member 7 in set 2 appends
            // "2:7" and a member 7 with no set appends "7".
            if (value.Set.HasValue)
                this.Builder.Append(value.Set.Value.AsString()).Append(':');
            this.Builder.Append(value.Member.AsString());
        }

        /// <summary>
        /// Handles the <see cref="Float"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Float"/> instance to be processed.</param>
        public void Visit(Float value) => this.Builder.Append(value.Value.ToRoundtripableString());

        /// <summary>
        /// Handles the <see cref="Long"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Long"/> instance to be processed.</param>
        public void Visit(Long value) => this.Builder.Append(value.Value.AsString());
        
        /// <summary>
        /// Handles the <see cref="Null"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Null"/> instance to be processed.</param>
        public void Visit(Null value) { }

        /// <summary>
        /// Index 0 to 15 maps a four-bit nibble to its uppercase hex digit.
        /// </summary>
        static readonly string HexChars = "0123456789ABCDEF";

        /// <summary>
        /// Handles the <see cref="OctetString"/> element.
        /// </summary>
        /// <param name="value">The <see cref="OctetString"/> instance to be processed.</param>
        public void Visit(OctetString value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // An empty octet string appends nothing, and the capacity call is skipped because
            // there is nothing to reserve.
            if (value.Length == 0)
                return;
                
            // Reserves two characters per byte up front so the loop does not grow the buffer: four
            // bytes add eight characters.
            this.Builder.EnsureCapacity(this.Builder.Length + value.Length * 2);
            for (int i = 0; i < value.Length; i++)
            {
                var b = value[i];
                // High nibble first, so each byte becomes two uppercase hex digits in reading
                // order: 0x3C is written as "3C", never "C3".
                this.Builder.Append(HexChars[b >> 4]);
                this.Builder.Append(HexChars[b & 0xF]);
            }
        }

        /// <summary>
        /// Handles the <see cref="OId"/> element.
        /// </summary>
        /// <param name="value">The <see cref="OId"/> instance to be processed.</param>
        public void Visit(OId value) => this.Builder.Append(value.Value.AsString());

        /// <summary>
        /// Handles the <see cref="Short"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Short"/> instance to be processed.</param>
        public void Visit(Short value) => this.Builder.Append(value.Value.AsString());

        /// <summary>
        /// Handles the <see cref="String"/> element.
        /// </summary>
        /// <param name="value">The <see cref="String"/> instance to be processed.</param>
        public void Visit(String value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // The text is written as it stands, with no quoting or escaping, so any '.' or ':'
            // inside it stays in the output.
            this.Builder.Append(value.Value);
        }

        /// <summary>
        /// Handles the <see cref="Time"/> element.
        /// </summary>
        /// <param name="value">The <see cref="Time"/> instance to be processed.</param>
        public void Visit(Time value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // Hours, minutes, seconds and fractional seconds are each optional and each written as
            // "*" when missing, so a time known only to the minute reads "14.30.*.*".
            this.WritePart(value.Hours);
            this.Builder.Append('.');
            this.WritePart(value.Minutes);
            this.Builder.Append('.');
            this.WritePart(value.Seconds);
            this.Builder.Append('.');
            this.WritePart(value.FractionalSeconds);
        }

        /// <summary>
        /// Handles the <see cref="UnsignedByte"/> element.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedByte"/> instance to be processed.</param>
        public void Visit(UnsignedByte value) => this.Builder.Append(value.Value.AsString());
        
        /// <summary>
        /// Handles the <see cref="UnsignedLong"/> element.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedLong"/> instance to be processed.</param>
        public void Visit(UnsignedLong value) => this.Builder.Append(value.Value.AsString());

        /// <summary>
        /// Handles the <see cref="UnsignedShort"/> element.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedShort"/> instance to be processed.</param>
        public void Visit(UnsignedShort value) => this.Builder.Append(value.Value.AsString());

        /// <summary>
        /// No closing text is written, so successive visits run together in the buffer with no
        /// separator between them; the caller adds any it needs or uses Clear between values.
        /// </summary>
        void IDataTypeVisitor.EndVisit() { }

        /// <summary>
        /// Collections are written as "[a, b]" with each element in its own text form; the
        /// elements are written here, so false keeps the collection from visiting them again.
        /// </summary>
        public bool Visit(Array value) => this.VisitElements(value);

        public bool Visit(List value) => this.VisitElements(value);

        public bool Visit(ListOf value) => this.VisitElements(value);

        public bool Visit(Struct value) => this.VisitElements(value);

        bool VisitElements(System.Collections.Generic.IEnumerable<IDataTypeValue> values)
        {
            this.Builder.Append('[');
            var first = true;
            foreach (var value in values)
            {
                if (!first)
                    this.Builder.Append(", ");
                first = false;
                value.Accept(this);
            }
            this.Builder.Append(']');
            return false;
        }

        public void Visit(AttributeReference value) => this.Builder.Append(value.ToString());

        public void Visit(ObjectReference value) => this.Builder.Append(value.ToString());

        /// <summary>
        /// Writes a known part with its AsString form or "*" when the part is missing, which keeps
        /// Time output in step with the extension method.
        /// </summary>
        void WritePart<T>(T? part) where T : struct, IFormattable
        {
            if (part.HasValue)
                this.Builder.Append(part.Value.AsString());
            else
                this.Builder.Append('*');
        }
    }

    /// <summary>
    /// Defines extension methods that format data type elements as <see cref="string"/>.
    /// </summary>
    public static class StringFormattingExtensions
    {
        /// <summary>
        /// Same uppercase table as the visitor, so both give the same hex text.
        /// </summary>
        static readonly string HexChars = "0123456789ABCDEF";

        /// <summary>
        /// Returns the string representation of the <see cref="BACoid"/>.
        /// </summary>
        /// <param name="value">The <see cref="BACoid"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="BACoid"/>.</returns>
        public static string AsString(this BACoid value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));
            // Matches the visitor's form so both paths give the same text for an identifier.
            return $"{value.Class.AsString()}:{value.Instance.AsString()}";
        }

        /// <summary>
        /// Returns the string representation of the <see cref="BitString"/>.
        /// </summary>
        /// <param name="value">The <see cref="BitString"/> instance to convert to <see cref="string"/>.</param>
        /// <param name="includeSet">Pass <c>false</c> to exclude the set, this may lead to duplicate results for a given <see cref="BitString"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="BitString"/>.</returns>
        public static string AsString(this BitString value, bool includeSet = true)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // The set prefix is written only when asked for and present; leaving it out can make
            // two bit strings from different sets produce the same text.
            var builder = includeSet && value.Set.HasValue ? new StringBuilder(value.Set.Value.AsString()).Append(':') : new StringBuilder();
                
            // An empty bit string returns just the prefix, such as "3:" or the empty string, and
            // the capacity step is skipped.
            if (value.Count == 0)
                return builder.ToString();
            builder.EnsureCapacity(builder.Length + value.Count);
            foreach (var bit in value)
                builder.Append(bit ? '1' : '0');
                
            return builder.ToString();
        }

        /// <summary>
        /// Returns the string representation of the <see cref="Boolean"/>.
        /// </summary>
        /// <param name="value">The <see cref="Boolean"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Boolean"/>.</returns>
        public static string AsString(this Boolean value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="Date"/>.
        /// </summary>
        /// <param name="value">The <see cref="Date"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Date"/>.</returns>
        public static string AsString(this Date value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // Same rules as the visitor, so a date known only by its year of 2024 becomes
            // "2024.*.*.*".
            string year = value.Year.HasValue ? value.Year.Value.AsString() : "*";
            string month = value.Month.Equals(Month.Any) ? "*" : ((Byte)value.Month).AsString();
            string day = value.Day.Equals(Day.Any) ? "*" : ((Byte)value.Day).AsString();
            string dayOfWeek = value.DayOfWeek.Equals(DayOfWeek.Any) ? "*" : ((Byte)value.DayOfWeek).AsString();

            return $"{year}.{month}.{day}.{dayOfWeek}";
        }

        /// <summary>
        /// Returns the string representation of the <see cref="Double"/>.
        /// </summary>
        /// <param name="value">The <see cref="Double"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Double"/>.</returns>
        public static string AsString(this Double value) => value.Value.ToRoundtripableString();

        /// <summary>
        /// Returns the string representation of the <see cref="EnumMember"/>.
        /// </summary>
        /// <param name="value">The <see cref="EnumMember"/> instance to convert to <see cref="string"/>.</param>
        /// <param name="includeSet">Pass <c>false</c> to exclude the set, this may lead to duplicate results for a given <see cref="EnumMember"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="EnumMember"/>.</returns>
        public static string AsString(this EnumMember value, bool includeSet = true)
        {
            // Leaving out the set can make members of different sets produce the same text, as the
            // parameter notes.
            if (includeSet && value.Set.HasValue)
                return $"{value.Set.Value.AsString()}:{value.Member.AsString()}";
            return value.Member.AsString();
        }

        /// <summary>
        /// Returns the string representation of the <see cref="Float"/>.
        /// </summary>
        /// <param name="value">The <see cref="Float"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Float"/>.</returns>
        public static string AsString(this Float value) => value.Value.ToRoundtripableString();

        /// <summary>
        /// Returns the string representation of the <see cref="Long"/>.
        /// </summary>
        /// <param name="value">The <see cref="Long"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Long"/>.</returns>
        public static string AsString(this Long value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="OId"/>.
        /// </summary>
        /// <param name="value">The <see cref="OId"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="OId"/>.</returns>
        public static string AsString(this OId value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="OctetString"/>.
        /// </summary>
        /// <param name="value">The <see cref="OctetString"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="OctetString"/>.</returns>
        public static string AsString(this OctetString value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));

            // An empty octet string returns the empty string before any array of length zero is
            // made.
            if (value.Length == 0)
                return string.Empty;
                
            // Each byte takes exactly two characters, so three bytes need a six-character array,
            // filled in place without resizing.
            var builder = new char[value.Length * 2];
            for (int i = 0; i < value.Length; i++)
            {
                var b = value[i];
                // Same high-nibble-first layout as the visitor, so both paths give the same text
                // for the same bytes; a byte of 0x0A fills slots i*2 and i*2+1 with "0A".
                builder[i * 2] = HexChars[b >> 4];
                builder[i * 2 + 1] = HexChars[b & 0xF];
            }
            return new string(builder);
        }

        /// <summary>
        /// Returns the string representation of the <see cref="Short"/>.
        /// </summary>
        /// <param name="value">The <see cref="Short"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Short"/>.</returns>
        public static string AsString(this Short value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="Time"/>.
        /// </summary>
        /// <param name="value">The <see cref="Time"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="Time"/>.</returns>
        public static string AsString(this Time value)
        {
            if (value is null)
                throw new ArgumentNullException(nameof(value));
                
            // The four parts are joined in fixed order with '.', giving "*.*.*.*" when nothing is
            // known.
            string part1 = FormatOptional(value.Hours);
            string part2 = FormatOptional(value.Minutes);
            string part3 = FormatOptional(value.Seconds);
            string part4 = FormatOptional(value.FractionalSeconds);
            return $"{part1}.{part2}.{part3}.{part4}";
        }

        /// <summary>
        /// Shared with the Time formatting, so a missing part becomes "*" and a present part uses
        /// its AsString form.
        /// </summary>
        internal static string FormatOptional<T>(T? part) where T : struct, IFormattable => part.HasValue ? part.Value.AsString() : "*";

        /// <summary>
        /// Returns the string representation of the <see cref="UnsignedByte"/>.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedByte"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="UnsignedByte"/>.</returns>
        public static string AsString(this UnsignedByte value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="UnsignedLong"/>.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedLong"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="UnsignedLong"/>.</returns>
        public static string AsString(this UnsignedLong value) => value.Value.AsString();

        /// <summary>
        /// Returns the string representation of the <see cref="UnsignedShort"/>.
        /// </summary>
        /// <param name="value">The <see cref="UnsignedShort"/> instance to convert to <see cref="string"/>.</param>
        /// <returns>The <see cref="string"/> representation of the <see cref="UnsignedShort"/>.</returns>
        public static string AsString(this UnsignedShort value) => value.Value.AsString();
    }
}
