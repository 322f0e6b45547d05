using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A time of day; each part may be unspecified (null), which matches any value.
    /// </summary>
    public class Time : IEquatableDataTypeValue<Time>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Time"/> class.
        /// </summary>
        /// <param name="hours">0 to 23, or null.</param>
        /// <param name="minutes">0 to 59, or null.</param>
        /// <param name="seconds">0 to 59, or null.</param>
        /// <param name="fractionalSeconds">Hundredths of a second, 0 to 99, or null.</param>
        public Time(byte? hours, byte? minutes, byte? seconds, byte? fractionalSeconds)
        {
            Hours = Check(hours, 23, nameof(hours));
            Minutes = Check(minutes, 59, nameof(minutes));
            Seconds = Check(seconds, 59, nameof(seconds));
            FractionalSeconds = Check(fractionalSeconds, 99, nameof(fractionalSeconds));
        }

        private static byte? Check(byte? part, byte max, string name)
        {
            if (part > max)
            {
                throw new ArgumentOutOfRangeException(name, "Value must be null or in the range 0 to " + max.AsString() + ". Found " + part.Value.AsString() + ".");
            }
            return part;
        }

        public byte? Hours { get; }

        public byte? Minutes { get; }

        public byte? Seconds { get; }

        public byte? FractionalSeconds { get; }

        /// <inheritdoc />
        public DataType Type => DataType.Time;

        /// <inheritdoc />
        public override string ToString() => Part(Hours) + "." + Part(Minutes) + "." + Part(Seconds) + "." + Part(FractionalSeconds);

        private static string Part(byte? part) => part.HasValue ? part.Value.AsString() : "*";

        /// <inheritdoc />
        public override int GetHashCode() => (((((Hours.GetHashCode() * 397) ^ Minutes.GetHashCode()) * 397) ^ Seconds.GetHashCode()) * 397) ^ FractionalSeconds.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => obj is Time other && Equals(other);

        /// <inheritdoc />
        public bool Equals(Time other) => !(other is null) && Hours == other.Hours && Minutes == other.Minutes && Seconds == other.Seconds && FractionalSeconds == other.FractionalSeconds;

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);
    }
}
