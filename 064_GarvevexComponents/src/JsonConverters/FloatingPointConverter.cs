/*
 * Writes float and double values for Newtonsoft.Json as raw round-trip number text in the
 * invariant culture; CanRead is false, so the serializer never calls ReadJson and reads with its
 * default handling.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;

namespace Garvevex.Components.JsonConverters
{
    /// <summary>
    /// Converts floating point values.
    /// </summary>
    /// <remarks>Needed for Garvevex APIs sending back invalid JSON encoding for floating point values.</remarks>
    public class FloatingPointConverter : JsonConverter
    {
        /// <inheritdoc />
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            if (value is float floatValue)
            {
                // G9 gives enough digits to round-trip any float, and the invariant culture keeps
                // the period as the decimal separator.
                writer.WriteRawValue(floatValue.ToString("G9", CultureInfo.InvariantCulture));
            }
            else
            {
                // CanConvert admits only float and double, so this branch always receives a boxed
                // double, and G17 round-trips it.
                writer.WriteRawValue(((double)value).ToString("G17", CultureInfo.InvariantCulture));
            }
        }

        /// <inheritdoc />
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            throw new NotSupportedException();
        }

        /// <inheritdoc />
        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(float) || objectType == typeof(double);
        }

        /// <inheritdoc />
        public override bool CanRead => false;

        /// <inheritdoc />
        public override bool CanWrite => true;
    }
}
