/*
 * Holds the bytes of one context-specific field and reads them back as any of several types on
 * demand. Decode takes the next field's bytes from a shared reader, and each Create method builds
 * the bytes with a BACnetWriter. Both paths end in the private constructor, which wraps the bytes
 * in a private reader and takes the tag number from it. Each typed getter resets that private
 * reader and tries one read, so getters can be called in any order and any number of times. Most
 * of them return null, or false for IsNull, when the bytes don't decode as that type. Equality
 * compares the raw bytes.
 */
using System;

namespace SolreTra.Garvevex.BACnet
{
    internal class ContextSpecificField : Field
    {
        /// <summary>
        /// Context tag number taken once at construction; it is passed to every typed read and
        /// write and is reported by Tag.
        /// </summary>
        private readonly byte tag;

        /// <summary>
        /// Private reader over this field's own bytes only, so reading here never moves the reader
        /// that Decode was given.
        /// </summary>
        private readonly BACnetReader reader;

        private ContextSpecificField(byte[] bytes)
        {
            reader = new BACnetReader(bytes);
            // The tag is read once here; every getter calls Reset before reading, so the position
            // left by this call does not affect later reads.
            tag = reader.PeekAtTagNumberCS();
        }

        private delegate void WriteHandler(BACnetWriter writer);
        /// <summary>
        /// True only when a null read with this tag succeeds; any exception from the reader is
        /// turned into false.
        /// </summary>
        public bool IsNull
        {
            get
            {
                Reset();
                try
                {
                    reader.ReadNullCS(tag);
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }

        public bool? BooleanValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadBooleanCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        public uint? UnsignedValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadUnsignedCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }


        public int? SignedValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadSignedCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        public float? RealValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadRealCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        public double? DoubleValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadDoubleCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Unlike the other getters this has no catch, so a decoding failure reaches the caller,
        /// including callers of Value.
        /// </summary>
        public OctetString OctetStringValue
        {
            get
            {
                Reset();
                return reader.ReadOctetStringCS(tag);
            }
        }

        public string StringValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadStringCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Removes every NUL character from the decoded string, so "AB\0\0" becomes "AB"; a null
        /// StringValue stays null.
        /// </summary>
        public string CorrectedStringValue
        {
            get
            {
                return StringValue?.Replace("\0", string.Empty);
            }
        }

        public BitString BitStringValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadBitStringCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Enumerated values use the unsigned read, matching CreateEnumerated, which writes through
        /// CreateUnsigned.
        /// </summary>
        public uint? EnumValue => UnsignedValue;

        public BACnetDate? DateValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadDateCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }
        public BACnetTime? TimeValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadTimeCS(tag);
                }
                catch
                {
                    return null;
                }
            }
        }
        public ObjectIdentifier? ObjectIdentifierValue
        {
            get
            {
                Reset();
                try
                {
                    return reader.ReadObjectIdentifierCS(tag);
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Opening, closing and application tags are rejected with BACnetException. Otherwise
        /// ReadCS consumes the whole field, so the caller's reader ends up past it and this
        /// instance gets the field's bytes.
        /// </summary>
        public static ContextSpecificField Decode(BACnetReader reader)
        {
            if (reader.PeekForAP() || reader.PeekForOpen() || reader.PeekForClose())
            {
                throw new BACnetException("The next field in the reader is not context specific.");
            }
            var tag = reader.PeekAtTagNumberCS();

            return new ContextSpecificField(reader.ReadCS(tag));
        }


        private void Reset()
        {
            reader.Reset();
        }

        #region Field members
        /// <summary>
        /// Tries the string reading first; only when that yields null does it fall back to the
        /// octet string read, which can throw.
        /// </summary>
        public override object Value
        {
            get
            {
                return (object)CorrectedStringValue ?? OctetStringValue;
            }
        }

        /// <summary>
        /// The decimal tag number, for example tag 3 gives "3", which Field.ToString prints as
        /// "(3,value)".
        /// </summary>
        public override string Tag => tag.ToString();
        #endregion

        public static ContextSpecificField CreateNull(byte tag)
        {
            return Create(writer => { writer.WriteNullCS(tag); });
        }

        /// <summary>
        /// Runs the callback against a fresh writer and wraps the written bytes. A created field
        /// therefore compares equal to a decoded field with the same bytes.
        /// </summary>
        private static ContextSpecificField Create(WriteHandler write)
        {
            var writer = new BACnetWriter();
            write(writer);
            return new ContextSpecificField(writer.ToArray());
        }

        public static ContextSpecificField CreateBoolean(bool value, byte tag)
        {
            return Create(writer => { writer.WriteBooleanCS(value, tag); });
        }

        public static ContextSpecificField CreateUnsigned(uint value, byte tag)
        {
            return Create(writer => { writer.WriteUnsignedCS(value, tag); });
        }

        public static ContextSpecificField CreateSigned(int value, byte tag)
        {
            return Create(writer => { writer.WriteSignedCS(value, tag); });
        }

        public static ContextSpecificField CreateReal(float value, byte tag)
        {
            return Create(writer => { writer.WriteRealCS(value, tag); });
        }

        public static ContextSpecificField CreateDouble(double value, byte tag)
        {
            return Create(writer => { writer.WriteDoubleCS(value, tag); });
        }

        public static ContextSpecificField CreateOctetString(OctetString value, byte tag)
        {
            return Create(writer => { writer.WriteOctetStringCS(value, tag); });
        }

        public static ContextSpecificField CreateString(string value, byte tag)
        {
            return Create(writer => { writer.WriteStringCS(value, tag); });
        }


        public static ContextSpecificField CreateBitString(BitString value, byte tag)
        {
            return Create(writer => { writer.WriteBitStringCS(value, tag); });
        }

        public static ContextSpecificField CreateEnumerated(uint value, byte tag)
        {
            return CreateUnsigned(value, tag);
        }


        public static ContextSpecificField CreateDate(BACnetDate value, byte tag)
        {
            return Create(writer => { writer.WriteDateCS(value, tag); });
        }


        public static ContextSpecificField CreateTime(BACnetTime value, byte tag)
        {
            return Create(writer => { writer.WriteTimeCS(value, tag); });
        }


        public static ContextSpecificField CreateObjectIdentifier(ObjectIdentifier value, byte tag)
        {
            return Create(writer => { writer.WriteObjectIdentifierCS(value, tag); });
        }


        public override bool Equals(object obj)
        {
            return Equals(obj as ContextSpecificField);
        }

        /// <summary>
        /// Adds the tag to the string's hash. A field whose bytes don't decode as a string hashes
        /// to its tag alone. Equal bytes give equal tag and string, so this agrees with Equals.
        /// </summary>
        public override int GetHashCode()
        {
            // StringValue resets and reads the private reader; later getters reset again, so
            // hashing does not disturb them.
            var str = StringValue;
            return tag + (str == null ? 0 : str.GetHashCode());
        }

        /// <summary>
        /// Equal only when the full contents of both underlying streams match byte for byte; a null
        /// argument gives false.
        /// </summary>
        public bool Equals(ContextSpecificField other)
        {
            if (other == null) return false;
            return EnumerableHelper.Equals((System.Collections.ICollection)reader.BaseStream.ToArray(), (System.Collections.ICollection)other.reader.BaseStream.ToArray());
        }
    }
}
