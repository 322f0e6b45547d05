/*
 * Base type for one decoded field of a payload. A static dispatcher picks the subtype from the
 * next tag: application, opening, closing, and otherwise context-specific. Decode(BACnetReader)
 * catches every exception and returns it as an ErrorField, whose IsError is true and whose Value
 * is the exception. Exceptions that are not BACnetException are first wrapped together with the
 * reader's stream. ToString formats every field as "(Tag,Value)".
 */
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
    /// <summary>
    /// Base class for any field in a BACnet Payload
    /// </summary>
    public abstract class Field
    {
        protected Field()
        {
        }

        public abstract string Tag { get; }

        public virtual bool IsError => false;

        public virtual object Value => string.Empty;

        #region Class overrides
        /// <summary>
        /// Sealed, so every field prints the same way; for example, context tag 2 holding "AB"
        /// prints "(2,AB)", and an opening tag 1 prints "(Open-1,)" because its Value is the empty
        /// string.
        /// </summary>
        public sealed override string ToString()
        {
            var sb = new StringBuilder();
            sb.Append("(");
            sb.Append(Tag);
            sb.Append(",");
            sb.Append(Value);
            sb.Append(")");
            return sb.ToString();
        }
        #endregion

        /// <summary>
        /// Decode the given byte array as a Garvevex payload
        /// </summary>
        /// <param name="payload">Array of bytes that return garvevex values</param>
        /// <returns>A Field object representing that data</returns>
        public static Field Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Order matters because context-specific is the fallback; ContextSpecificField.Decode
        /// checks the other three kinds again and throws if one is next.
        /// </summary>
        public static Field Decode(BACnetReader reader)
        {
            try
            {
                if (reader.PeekForAP()) return ApplicationField.Decode(reader);
                if (reader.PeekForOpen()) return OpenField.Decode(reader);
                if (reader.PeekForClose()) return CloseField.Decode(reader);
                return ContextSpecificField.Decode(reader);
            }
            catch (BACnetException ex)
            {
                // Decode errors become a field instead of propagating; UnknownPayload stops
                // reading at the first such field.
                return new ErrorField(ex);
            }
            catch (System.Exception ex)
            {
                return new ErrorField(
                    new BACnetException(
                        "An unknown error was detected during decoding",
                        reader.BaseStream,
                        ex));
            }
        }

        private class OpenField : Field
        {
            private readonly byte tag;
            private OpenField(byte tag)
            {
                this.tag = tag;
            }

            public override string Tag => "Open-" + tag;


            public static Field.OpenField Decode(BACnetReader reader)
            {
                var tag = reader.PeekAtTagNumberCS();
                // Consumes the opening tag, so the next Decode call sees the enclosed content
                // rather than this tag again.
                reader.ReadOpenTag(tag);
                return new Field.OpenField(tag);
            }
        }

        private class CloseField : Field
        {
            private readonly byte tag;
            private CloseField(byte tag)
            {
                this.tag = tag;
            }

            public override string Tag => "Close-" + tag;


            public static Field.CloseField Decode(BACnetReader reader)
            {
                var tag = reader.PeekAtTagNumberCS();
                // Consumes the closing tag, so decoding continues after the enclosed block.
                reader.ReadCloseTag(tag);
                return new Field.CloseField(tag);
            }
        }

        private class ErrorField : Field
        {
            private readonly BACnetException exception;

            public ErrorField(BACnetException e)
            {
                exception = e;
            }

            #region Field members

            public override bool IsError => true;

            public override string Tag => "Error";

            public override object Value => exception;
            #endregion
        }
    }
}
