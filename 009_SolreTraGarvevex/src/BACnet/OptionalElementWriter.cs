/*
 * Writer counterpart of OptionalElementReader: present values are written between opening and
 * closing tags with the given number, and absent values write nothing.
 */
namespace SolreTra.Garvevex.BACnet
{
    public class OptionalElementWriter : BACnetWriter
    {
        private OptionalElementWriter(BACnetWriter writer) : base(writer)
        {
        }

        public static OptionalElementWriter Wrap(BACnetWriter writer)
        {
            return new OptionalElementWriter(writer);
        }

        /// <summary>
        /// A null reference writes nothing, which ReadOptional reads back as Missing because no
        /// opening tag follows.
        /// </summary>
        public void WriteOptional<T>(byte tagNumber, T element, IBACnetEncoder<T> encoder)
            where T : class
        {
            if (element != null)
            {
                Write(tagNumber, element, encoder);
            }
        }

        /// <summary>
        /// The encoder writes into this same writer, so its bytes land between the opening and
        /// closing tags.
        /// </summary>
        private void Write<T>(byte tagNumber, T element, IBACnetEncoder<T> encoder)
        {
            WriteOpenCS(tagNumber);
            encoder.Encode(element, this);
            WriteCloseCS(tagNumber);
        }

        /// <summary>
        /// A Missing element writes nothing; a present one is written through the same tagged
        /// wrapper as the reference overload.
        /// </summary>
        public void WriteOptional<T>(byte tagNumber, OptionalElement<T> element, IBACnetEncoder<T> encoder)
        {
            if (element.HasValue)
            {
                Write(tagNumber, element.Value, encoder);
            }
        }
    }
}
