/*
 * Reader that decodes values which may be absent, where a present value is wrapped in opening and
 * closing tags carrying a given number.
 */
using System;

namespace SolreTra.Garvevex.BACnet
{
    public class OptionalElementReader : BACnetReader
    {
        public OptionalElementReader(byte[] payload) : base(payload)
        {
        }

        private OptionalElementReader(BACnetReader bacnetReader) : base(bacnetReader)
        {
        }

        /// <summary>
        /// A null reader is rejected with ArgumentNullException.
        /// </summary>
        public static OptionalElementReader Wrap(BACnetReader reader)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }
            return new OptionalElementReader(reader);
        }

        /// <summary>
        /// If an opening tag with this number is next, it reads that tag, decodes the inner value
        /// with the decoder and reads the matching closing tag. Otherwise it returns Missing
        /// without further reads. The cast uses the implicit conversion, which throws
        /// InvalidCastException if the decoder returns null.
        /// </summary>
        public OptionalElement<T> ReadOptional<T>(byte tagNumber, IBACnetEncoder<T> decoder)
        {
            OptionalElement<T> result;
            if (PeekForOpenCS(tagNumber))
            {
                ReadOpenTag(tagNumber);
                result = (OptionalElement<T>)decoder.Decode(this);
                ReadCloseTag(tagNumber);
            }
            else
            {
                result = OptionalElement<T>.Missing;
            }
            return result;
        }
    }
}
