/*
 * Decodes a whole byte sequence into a read-only list of fields without knowing its layout. It
 * calls Field.Decode repeatedly until the stream ends or a decoded field is an error.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
    public class UnknownPayload : ReadOnlyCollection<Field>
    {
        private UnknownPayload(IList<Field> fields) : base(fields)
        {
        }

        /// <summary>
        /// Decoding stops at the first error, so an error can only be the last field; an empty
        /// payload reports no error.
        /// </summary>
        public bool HasError =>
            Count != 0 && this[Count - 1].IsError;

        public static UnknownPayload Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static UnknownPayload Decode(BACnetReader reader)
        {
            var list = new List<Field>();
            var hasError = false;
            // The loop ends after the error field is added, so that error is kept as the final
            // item.
            while (!reader.EndOfStream && !hasError)
            {
                var item = Field.Decode(reader);
                list.Add(item);
                hasError = item.IsError;
            }
            return new UnknownPayload(list);
        }

        /// <summary>
        /// Joins each field's "(Tag,Value)" text with commas inside brackets, for example
        /// "[(Open-1,),(Close-1,)]"; an empty payload gives "[]".
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            bool first = true;
            sb.Append('[');
            foreach (var field in this)
            {
                if (!first) sb.Append(',');
                sb.Append(field.ToString());
                first = false;
            }
            sb.Append(']');
            return sb.ToString();
        }
    }
}
