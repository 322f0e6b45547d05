using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SolreTra.Garvevex.BACnet
{
    /// <summary> A class for reading BACnet Application protocol values. </summary>
    public class BACnetReader
    {
        /// <summary> The invalid type. </summary>
        private const byte InvalidType = 255;
        
        /// <summary> The windows 1252 codepage. </summary>
        private const string WINDOWS1252CODEPAGE = "windows-1252";
        
        /// <summary> The code page us ascii. </summary>
        private const string USASCIICODEPAGE = "us-ascii";

        /// <summary> An invalid tag number. </summary>
        public const byte InvalidTagNumber = 255;

        ///<summary>BinaryReader used to read the values.</summary>
        protected BinaryReader rdr;

        /// <summary> True if fallback code page supported. </summary>
        private Boolean FallbackCodePageSupported = true;

        /// <summary> Information describing the fallback code. </summary>
        private String FallbackCodePage = WINDOWS1252CODEPAGE;

        /// <summary> Initializes a new instance of the <see cref="BACnetReader" /> class.
        /// </summary>
        /// <param name="buffer"> A Byte Array that contains all the data that you plan on reading. </param>
        public BACnetReader(byte[] buffer)
        {
            // The stream wraps the caller's array without copying, so changes to that array after
            // construction are visible to later reads.
            var ms = new MemoryStream(buffer);
            rdr = new BinaryReader(ms);
            InitializeFallbackCodepage();

        }

        /// <summary> Constructor that allows one BACnetReader to copy an existing one.
        ///  </summary>
        /// <param name="reader"> The BacnetReader that we want to copy in order to have multiple
        ///  readers working on the same buffer. </param>
        protected BACnetReader(BACnetReader reader)
        {
            // Both readers share one BinaryReader and therefore one stream position; a read
            // through either advances the other.
            this.rdr = reader.rdr;
            InitializeFallbackCodepage();
        }
        
        /// <summary> Initializes the fallback codepage. </summary>
        private void InitializeFallbackCodepage()
        {
            // Windows-1252 is preferred; us-ascii is tried only when that code page cannot be
            // loaded, and if neither loads, ANSI strings that fail UTF-8 decoding are rethrown
            // instead of falling back.
            try
            {
                Encoding.GetEncoding(WINDOWS1252CODEPAGE);
                this.FallbackCodePage = WINDOWS1252CODEPAGE;
            }
            catch (ArgumentException)
            {
                try
                {
                    Encoding.GetEncoding(USASCIICODEPAGE);
                    this.FallbackCodePage = USASCIICODEPAGE;
                }
                catch (ArgumentException)
                {
                    this.FallbackCodePageSupported = false;
                }
            }
        }

        /// <summary> Property that allows access to the internal buffer of this BACnetReader if needed.
        ///  </summary>
        /// <value> The base stream. </value> <remarks> Think very carefully about using this
        /// property to manually manipulate the internal buffer of this object as it will affect any
        /// other methods that are currently using the buffer. </remarks>
        public MemoryStream BaseStream
        {
            get
            {
                // The cast holds because every constructor ends up with a BinaryReader over a
                // MemoryStream.
                return (MemoryStream) this.rdr.BaseStream;
            }
        }

        /// <summary> Has the reader read to the end of this BACnet structure. (Remember that multiple
        /// structures can be in one buffer. Have we read all of the data in this structure.)  </summary>
        /// <value> true if we are at the end of the stream, false if stream still has data. </value>
        public bool EndOfStream
        {
            get
            {
                // This covers the whole buffer, not a single structure; several structures packed
                // in one buffer all share this end.
                return this.rdr.BaseStream.Position >= this.rdr.BaseStream.Length;
            }
        }

        /// <summary>
        /// Resets the reader to the start of the BaseStream.
        /// </summary>
        public void Reset()
        {
            // Because the stream is shared, this also rewinds any reader built from this one with
            // the copy constructor.
            this.BaseStream.Position = 0;
        }

        /// <summary> Reads an application primitive null value (throws an exception if unexpected)
        /// and then advances the reader. </summary>
        public void ReadNullAP()
        {
            ReadNull(this.ReadApplicationHeader(TagType.Null));
        }

        /// <summary>  (Reads an application primitive boolean value (throws an exception if
        /// unexpected) and then advances the reader.)  </summary>
        /// <returns> Next value as a bool. </returns>
        public bool ReadBooleanAP()
        {
            // For an application boolean the header returns the value bits themselves (0 or 1),
            // not a length, and no content bytes follow.
            return Convert.ToBoolean(this.ReadApplicationHeader(TagType.Boolean));
        }

        /// <summary> Reads an application primitive character string value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as a string. </returns>
        public String ReadStringAP()
        {
            var length = this.ReadApplicationHeader(TagType.CharacterString);
            return this.ReadString(length);
        }

        /// <summary> Reads an application primitive enumerated value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as a uint. </returns>
        public uint ReadEnumAP()
        {
            var length = this.ReadApplicationHeader(TagType.Enumerated);
            return this.ReadBigEndianUnsigned((Int32)length);
        }

        /// <summary> Reads an application primitive enumerated value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as a byte. </returns>
        public byte ReadEnum8AP()
        {
            // The cast keeps only the low 8 bits, so an enumeration above 255 wraps silently, e.g.
            // 256 becomes 0.
            return (byte)this.ReadEnumAP();
        }

        /// <summary> Reads an application primitive enumerated value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as an ushort. </returns>
        public ushort ReadEnum16AP()
        {
            // The cast keeps only the low 16 bits, so 65536 becomes 0.
            return (ushort)this.ReadEnumAP();
        }

        /// <summary> Reads an application primitive unsigned integer value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as an uint. </returns>
        public uint ReadUnsignedAP()
        {
            var length = this.ReadApplicationHeader(TagType.Unsigned);
            return this.ReadBigEndianUnsigned((Int32) length);
        }

        /// <summary> Reads an application primitive signed integer value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as an int. </returns>
        public int ReadSignedAP()
        {
            var length = this.ReadApplicationHeader(TagType.Signed);
            return this.ReadBigEndianSigned((Int32) length);
        }

        /// <summary> Reads an application primitive floating point value (throws an exception if
        /// unexpected) and then advances the reader. </summary>
        /// <returns> Next value as a float. </returns>
        public float ReadRealAP()
        {
            var length = this.ReadApplicationHeader(TagType.Real);
            return this.ReadReal(length);
        }

        /// <summary> Reads an application primitive extended floating point (throws an exception if
        /// unexpected) and advances the reader. </summary>
        /// <returns> Next value as a double. </returns>
        public double ReadDoubleAP()
        {
            var length = this.ReadApplicationHeader(TagType.Double);
            return this.ReadDouble(length);
        }

        /// <summary> Reads an application primitive bit string (throws an exception if unexpected)
        /// and then advances the reader. </summary>
        /// <returns> Next value as a BitString. </returns>
        public BitString ReadBitStringAP()
        {
            var length = this.ReadApplicationHeader(TagType.BitString);
            return this.ReadBitString(length);
        }

        /// <summary> Reads an application primitive octet string (throws an exception if unexpected)
        /// and advances the reader. </summary>
        /// <returns> Next value as an OctetString. </returns>
        public OctetString ReadOctetStringAP()
        {
            var length = this.ReadApplicationHeader(TagType.OctetString);
            return this.ReadOctetString(length);
        }

        /// <summary> Reads an application primitive date value (throws an exception if unexpected) and
        /// advances the reader. </summary>
        /// <returns> Next value as a BACnetDate. </returns>
        public BACnetDate ReadDateAP()
        {
            var length = this.ReadApplicationHeader(TagType.Date);
            return this.ReadDate(length);
        }

        /// <summary> Reads an application primitive time value (throws an exception if unexpected).
        /// </summary>
        /// <returns> Next value as a BACnetTime. </returns>
        public BACnetTime ReadTimeAP()
        {
            var length = this.ReadApplicationHeader(TagType.Time);
            return this.ReadTime(length);
        }

        /// <summary> Reads an application primitive object identifier value (throws an exception if
        /// unexpected) and advances the reader. </summary>
        /// <returns> Next value an ObjectIdentifier. </returns>
        public ObjectIdentifier ReadObjectIdentifierAP()
        {
            var length = this.ReadApplicationHeader(TagType.ObjectIdentifier);
            return this.ReadObjectIdentifier(length);
        }

        /// <summary> Reads an application primitive value of any type (throws an exception if
        /// unexpected) and advances the reader. Note that structured/aggregate types are not supported. Use ReadAnyCS for that. </summary>
        /// <returns> A BACnetValue. </returns>
        public BACnetValue ReadAnyAP()
        {
            // A peek that finds a context tag or the end of the stream yields 255, which matches
            // no case and lands in the default throw.
            var next = (TagType) this.PeekAtTagNumberAP();
            switch (next)
            {
                case TagType.Null:
                    // Null has no content, so ReadNullAP only checks that the length is zero.
                    ReadNullAP();
                    return BACnetValue.FromNone();
                case TagType.Boolean:
                    return BACnetValue.FromBoolean(ReadBooleanAP());
                case TagType.Unsigned:
                    return BACnetValue.FromUnsigned(ReadUnsignedAP());
                case TagType.Signed:
                    return BACnetValue.FromSigned(ReadSignedAP());
                case TagType.Real:
                    return BACnetValue.FromSingle(ReadRealAP());
                case TagType.Double:
                    return BACnetValue.FromDouble(ReadDoubleAP());
                case TagType.BitString:
                    return BACnetValue.FromBitString(ReadBitStringAP());
                case TagType.CharacterString:
                    return BACnetValue.FromString(ReadStringAP());
                case TagType.Enumerated:
                    return BACnetValue.FromEnum(ReadEnumAP());
                case TagType.Date:
                    return BACnetValue.FromDate(ReadDateAP());
                case TagType.Time:
                    return BACnetValue.FromTime(ReadTimeAP());
                case TagType.ObjectIdentifier:
                    return BACnetValue.FromObjectIdentifier(ReadObjectIdentifierAP());
                case TagType.OctetString:
                    return BACnetValue.FromOctetString(ReadOctetStringAP());
                default:
                    throw new BACnetException("ReadAnyAP does not support this data type", this.BaseStream);
            }
        }

        /// <summary> Reads the header of an application character tag (and its optional extended
        /// length value) and returns the contained type and length. </summary>
        /// <exception cref="BACnetException"> Thrown when invalid data is encountered. </exception>
        /// <param name="expectedType"> The expected tag. </param>
        /// <returns> the length of the tag. </returns>
        private uint ReadApplicationHeader(TagType expectedType)
        {
            var headerByte = rdr.ReadByte();
            // The application tag number is the high nibble; extended tag numbers (15) are not
            // handled here, so they fail the type check.
            var tagType = (TagType) (byte) ((Tag.NumberMask & headerByte) >> 4);

            if (expectedType != tagType)
            {
                throw new BACnetException(
                    "BACnetReader expected a tag type of " + expectedType.ToString() + ", but we read " + tagType.ToString(), this.BaseStream);
            }

            // Bit 3 is the class bit: 0 means application, 1 means context-specific.
            var userInt = ((Tag.ClassMask & headerByte) >> 3);
            if (userInt != 0)
            {
                throw new BACnetException(
                    "When decoding a " + expectedType.ToString() + ", expected a Application class tag, but the tag was ContextSpecific.", this.BaseStream);
            }

            var lvt = (byte) (Tag.LVTMask & headerByte);

            // The boolean check must come before ReadLength, because a value of 1 would otherwise
            // be taken as a one-byte length.
            if (expectedType == TagType.Boolean)
            {
                // Boolean tags are weird in that their value is contained in the type and there is no following content, we have to special case them.
                if (lvt > 1)
                {
                    throw new BACnetException("Error decoding a boolean value of " + lvt.ToString() + ". It cannot be greater than 1.", BaseStream);
                }
                return lvt;
            }

            // An application header has no open or close forms, so values 5 to 7 all mean that an
            // extended length follows.
            return this.ReadLength(lvt);
            
        }

        /// <summary> Reads a context specific null value and advances the reader (throws an exception
        /// if unexpected). </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        public void ReadNullCS(byte expectedTagNumber)
        {
            ReadNull(this.ReadContextSpecificHeader(expectedTagNumber));
        }

        /// <summary> Reads a context specific boolean value and advances the reader (throws an
        /// exception if unexpected). </summary>
        /// <exception cref="BACnetException"> Thrown when the length of the Boolean is not 1. </exception>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The bool. </returns>
        public bool ReadBooleanCS(byte expectedTagNumber)
        {
            // Unlike an application boolean, a context boolean carries its value in one content
            // byte; any nonzero byte reads as true.
            if (this.ReadContextSpecificHeader(expectedTagNumber) != 1)
            {
                throw new BACnetException("The length of a Context Specific boolean must be 1.", this.BaseStream);
            }
            return Convert.ToBoolean(this.rdr.ReadByte());
        }

        /// <summary> Reads a context specific character string value and advances the reader (throws
        /// an exception if unexpected). </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The string. </returns>
        public String ReadStringCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadString(length);
        }

        /// <summary> Reads a context specific enumerated value and advances the reader (throws an
        /// exception if unexpected). </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The uint. </returns>
        public uint ReadEnumCS(byte expectedTagNumber)
        {
            // Enumerations and unsigned integers share the same big-endian encoding of 1 to 4
            // bytes, so no separate decoder is needed.
            return this.ReadUnsignedCS(expectedTagNumber);
        }

        /// <summary> Reads a context specific enumerated value and advances the reader (throws an
        /// exception if unexpected). </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The ushort. </returns>
        public ushort ReadEnum16CS(byte expectedTagNumber)
        {
            // The cast keeps only the low 16 bits of the enumeration value.
            return (ushort) this.ReadEnumCS(expectedTagNumber);
        }

        /// <summary> Reads an opening tag and advances the reader (throws an exception if
        /// unexpected). </summary>
        /// <exception cref="BACnetException"> Thrown when a tag of the wrong type is read. </exception>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        public void ReadOpenTag(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            // Value 6 in the low three bits marks an opening tag; ReadContextSpecificHeader
            // returns 6 and 7 as they are, without reading a length.
            if (length != Tag.Open)
            {
                throw new BACnetException("The BACnetReader expected an open constructed tag, but instead read " + length.ToString("X"), this.BaseStream);
            }
        }

        /// <summary> Reads a closing tag and advances the reader (throws an exception if
        /// unexpected). </summary>
        /// <exception cref="BACnetException"> Thrown when a tag of the wrong type is read. </exception>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        public void ReadCloseTag(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            // Value 7 in the low three bits marks a closing tag.
            if (length != Tag.Close)
            {
                throw new BACnetException("The BACnetReader expected a close constructed tag, but instead read " + length.ToString("X"), this.BaseStream);
            }
        }

        /// <summary> Reads a context specific unsigned integer value (throws if unexpected) and
        /// advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The uint. </returns>
        public uint ReadUnsignedCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadBigEndianUnsigned((Int32) length);
        }

        /// <summary> Reads a context specific signed integer value (throws if unexpected) and
        /// advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The int. </returns>
        public int ReadSignedCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadBigEndianSigned((Int32) length);
        }

        /// <summary> Reads a context specific floating point value (throws an exception if
        /// unexpected) and advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The float. </returns>
        public float ReadRealCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadReal(length);
        }

        /// <summary> Reads a context specific Extended floating point value (throws an exception if
        /// unexpected) and advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The double. </returns>
        public double ReadDoubleCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadDouble(length);
        }

        /// <summary> Reads a context specific octet string value (throws an exception if unexpected)
        /// and advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The OctetString. </returns>
        public OctetString ReadOctetStringCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadOctetString(length);
        }

        /// <summary> Reads a context specific bit string value (throws an exception if unexpected)
        /// and advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The BitString. </returns>
        public BitString ReadBitStringCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadBitString(length);
        }

        /// <summary> Reads a context specific date value (throws an exception if unexpected) and
        /// advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The BACnetDate. </returns>
        public BACnetDate ReadDateCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadDate(length);
        }

        /// <summary> Reads a context specific time value (throws an exception if unexpected) and
        /// advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The BACnetTime. </returns>
        public BACnetTime ReadTimeCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadTime(length);
        }

        /// <summary> Reads a context specific object identifier value (throws an exception if
        /// unexpected) and advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> The ObjectIdentifier. </returns>
        public ObjectIdentifier ReadObjectIdentifierCS(byte expectedTagNumber)
        {
            var length = this.ReadContextSpecificHeader(expectedTagNumber);
            return this.ReadObjectIdentifier(length);
        }

        /// <summary> Reads a value of any type that is contained in a context-specific tag. Advances the reader. </summary>
        /// <param name="expectedTagNumber"> The expected tag number. </param>
        /// <returns> A BACnetValue. </returns>
        public BACnetValue ReadAnyCS(byte expectedTagNumber)
        {
            // Each nesting level reads its inner context tags with the tag numbers they carry,
            // which need not follow the outer tag number.
            IList<BACnetValue> values = new List<BACnetValue>();
            var foundStructure = false;
            ReadOpenTag(expectedTagNumber);
            while (!PeekForClose())
            {
                // When the stream ends before a close tag, PeekForClose is false and PeekAtClass
                // returns -1, which reaches the throw below rather than looping.
                var nextClass = PeekAtClass();
                if (nextClass == TagClass.Application)
                {
                    values.Add(ReadAnyAP());
                }
                else if (nextClass == TagClass.ContextSpecific)
                {
                    var nestedTag = PeekAtTagNumberCS();
                    if (PeekForOpen())
                    {
                        values.Add(ReadAnyCS(nestedTag));
                        foundStructure = true;
                    }
                    else
                    {
                        values.Add(BACnetValue.FromOctetString(ReadOctetStringCS(nestedTag)));
                    }
                }
                else
                {
                    throw new BACnetException("During ReadAnyCS unexpectedly hit the end of stream");
                }
            }
            ReadCloseTag(expectedTagNumber);
            // A single primitive is unwrapped to a plain value; several values, or any nested
            // structure, give a list, even when only one element is present.
            if (values.Count == 1 && !foundStructure)
            {
                return values[0];
            }
            else
            {
                return BACnetValue.FromList(values);
            }
        }

        /// <summary> Reads arbitrary context specific encoding. </summary>
        /// <exception cref="InvalidOperationException"> Thrown when no context specific tag was
        /// present (according to PeekForClose).. </exception>
        /// <exception cref="BACnetException"> Thrown when a value specifies a length longer than the
        /// amount available in the buffer. </exception>
        /// <param name="tag"> The expected tag. </param>
        /// <returns> The bytes read, including all length specifiers. </returns>
        internal byte[] ReadCS(byte tag)
        {
            // The position is saved so that the header bytes can be read again and included in the
            // returned copy.
            var startPosition = this.BaseStream.Position;

            // Application, opening and closing tags are refused because only a primitive context
            // value has a length that says how many bytes to copy.
            if (this.PeekForAP() || this.PeekForOpen() || this.PeekForClose())
            {
                throw new InvalidOperationException();
            }

            var length = this.ReadContextSpecificHeader(tag);
            // This checks that the content fits before the buffer is allocated, so a corrupt
            // length cannot cause an oversized allocation.
            this.EnsureAvailable(length);
            var endPosition = this.BaseStream.Position;
            // This is the header size: 1 to 6 bytes, depending on extended tag and length bytes.
            // For example, a one-byte header with a length of 3 copies 4 bytes.
            var tagLen = (UInt32) (endPosition - startPosition);
            var totalLength = length + tagLen;
            var bufCopy = new byte[totalLength];
            // Rewinding and reading again leaves the stream just after the value, as a normal read
            // would.
            this.BaseStream.Position = startPosition;
            if (this.BaseStream.Read(bufCopy, 0, bufCopy.Length) != totalLength)
            {
                throw new BACnetException("A tag specified a length longer than the available number of bytes");
            }
            
            return bufCopy;
        }

        /// <summary> Reads a list of encodables, consuming the outer open and close tags. </summary>
        /// <typeparam name="T">The type to read.</typeparam>
        /// <param name="tagNumber"> The context tag to read. </param>
        /// <returns> The list of encodables that were in the input. </returns>
        public BACnetEncodableList<T> ReadListCS<T>(byte tagNumber)
        {
            ReadOpenTag(tagNumber);
            // Decode must stop at the closing tag and leave it unread for ReadCloseTag to consume.
            var list = BACnetEncodableList<T>.Decode(this);
            ReadCloseTag(tagNumber);
            return list;
        }

        /// <summary> Gets the next context-specific tag number without consuming it.</summary>
        /// <returns> If the next structure to read is a context specific tag, the next
        /// tag number, otherwise unknown (255). </returns>
        public byte PeekAtTagNumberCS()
        {
            if (this.PeekAtClass() == TagClass.ContextSpecific)
            {
                return this.PeekAtTagNumber();
            }
            else
            {
                return InvalidTagNumber;
            }
        }
        
        /// <summary> Gets the next application tag number.</summary>
        /// <returns> If the next structure to read is an application specific tag, the next
        /// tag number, otherwise unknown (255). </returns>
        private byte PeekAtTagNumberAP()
        {
            if (this.PeekAtClass() == TagClass.Application)
            {
                return this.PeekAtTagNumber();
            }
            else
            {
                return InvalidTagNumber;
            }
        }

        /// <summary> Gets the tag number from the next tag (context-specific or not) without
        /// consuming it. </summary>
        /// <returns> The next tag number, or 255 if there is no next tag. </returns>
        public byte PeekAtTagNumber()
        {
            if (this.EndOfStream) // Check for end of stream
            {
                return InvalidTagNumber;
            }
            //Save our current position (the head byte of the next tag).
            var old = this.rdr.BaseStream.Position;
            // The reader rewinds afterwards, so the stream position is unchanged on every return
            // path.
            var headByte = this.rdr.ReadByte(); //consume the head byte of the next tag
            // This reads the high nibble whatever the class, so for an application tag it is the
            // type number.
            var tagType = (byte) ((Tag.NumberMask & headByte) >> 4);
            //temporarily read the type out of the high 4 bits of this head byte
            if (tagType == Tag.ExtendedNumber) // Determine if the type was in the extended value of next byte
            {
                // Go through end of stream check again just to be safe
                if (this.EndOfStream)
                {
                    this.rdr.BaseStream.Position = old;
                    return InvalidTagNumber;
                }
                tagType = this.rdr.ReadByte();
            }
            this.rdr.BaseStream.Position = old; // Reset our current position
            return tagType;
        }

        /// <summary> Peeks ahead to determine if the next structure is a constructed type tag. See also PeekForOpenCS</summary> <remarks> The type 6 (last 3 bits of the head byte) indicates that the next structure is an open type tag (which means that the next structure is a constructed element.) </remarks>
        /// <returns> true if the next structure is an opening tag.</returns>
        public bool PeekForOpen()
        {
            // PeekAtTypeCS returns 255 for application tags, so an application tag with a length
            // of 6 is not taken for an opening tag.
            return Tag.Open == PeekAtTypeCS();
        }

        /// <summary> Peeks ahead to determine if the next structure is a constructed type tag and matches a particular tag number. See also PeekForOpen</summary>
        /// <param name="expectedTag"> The expected tag. </param>
        /// <returns> true if the next structure is an opening tag for the specified tag number.</returns>
        public bool PeekForOpenCS(byte expectedTag)
        {
            return PeekForOpen() && PeekAtTagNumberCS() == expectedTag;
        }

        /// <summary> Peeks ahead to determine if the next structure is an end of constructed type tag. See
        /// also PeekForCloseCS.</summary>
        /// <remarks> The type 7 (last three bits of the head type byte) indicates that the next
        /// structure is an Closing tag (which means that we are coming to the end of a constructed element. </remarks>
        /// <returns> true if the next structure is an closing tag. </returns>
        public bool PeekForClose()
        {
            return Tag.Close == PeekAtTypeCS();
        }

        /// <summary> Peeks ahead to determine if the next structure is an a close tag and
        /// matches a particular tag number. See also PeekForClose.</summary>
        /// <param name="expectedTag"> The expected tag. </param>
        /// <returns> true if the next structure is a closing tag for the specified tag number. </returns>
        public bool PeekForCloseCS(byte expectedTag)
        {
            return PeekForClose() && (PeekAtTagNumberCS() == expectedTag);
        }

        /// <summary> Peeks at the next class. </summary>
        /// <returns> The next tag class, or -1 if there is no next tag. </returns>
        private TagClass PeekAtClass()
        {
            if (this.EndOfStream)
            {
                // There is no TagClass member for -1; callers compare it with Application and
                // ContextSpecific, and it matches neither.
                return (TagClass) (-1);
            }
            //Save our current position (the head byte of the next tag).
            var old = this.rdr.BaseStream.Position;
            var headByte = this.rdr.ReadByte(); //consume the head byte of the next tag
            var tagClass = (byte) ((Tag.ClassMask & headByte) >> 3);
            this.rdr.BaseStream.Position = old; // Reset our current position
            return (TagClass) tagClass;
        }

        /// <summary> Peeks at the next type. </summary>
        /// <remarks> If the class of the structure is not a context specific tag then we return
        /// InvalidType. This is because the last 3 bits of next element will not be a 'type',
        /// since they can only be a type if the 4th bit indicates this is a context specific tag. </remarks> <returns> The type of
        /// the next tag if the tag is a context specific tag, otherwise InvalidType </returns>
        private byte PeekAtTypeCS()
        {
            if (this.EndOfStream)
            {
                return InvalidType;
            }
            //Save our current position (the head byte of the next tag).
            var old = this.rdr.BaseStream.Position;
            var headByte = this.rdr.ReadByte(); //consume the head byte of the next tag

            //determine if the next structure is a context specific tag
            byte tagType;
            // The low three bits hold a length (or a boolean value) for application tags, so they
            // are ignored unless the context bit is set.
            if (((byte) (Tag.ClassMask & headByte)) == 0)
            {
                tagType = InvalidType;
            }
            else
            {
                tagType = (byte) (Tag.LVTMask & headByte); //the type is the last three bits
            }
            this.rdr.BaseStream.Position = old; // Reset our current position
            return tagType;
        }

        /// <summary> Peeks ahead to determine if the next structure is a tag specified for the
        /// application layer. </summary> <remarks>The class 0 indicates that the next structure is
        /// an application layer specific tag</remarks>
        /// <returns>true if the next structure is an application layer specific tag</returns>
        public bool PeekForAP()
        {
            //Save our current position (the head byte of the next tag).
            var old = this.rdr.BaseStream.Position;
            // Unlike the other peeks there is no end-of-stream check, so at the end of the buffer
            // this throws EndOfStreamException instead of returning false.
            var headByte = this.rdr.ReadByte(); //consume the head byte of the next tag

            //determine if the next structure is a context specific tag, the fourth bit is the class, 0 is application specific
            var tagtype = ((byte) (Tag.ClassMask & headByte)) == 0;
            this.rdr.BaseStream.Position = old; // Reset our current position

            return tagtype;
        }

        ///<summary>Read a BACnet Context Specific Tag, and determine how many bytes the data 
        ///in this structure is.
        ///</summary> 
        ///<param name='expectedTagNumber'>The expected tag number.</param>
        ///<returns> The length of the data in the tag.</returns>
        protected uint ReadContextSpecificHeader(byte expectedTagNumber)
        {
            var headerByte = this.rdr.ReadByte();
            var tagType = (byte) ((Tag.NumberMask & headerByte) >> 4);
            if (tagType == Tag.ExtendedNumber) // Determine if the type was in the extended value of next byte
            {
                // The extended tag byte comes before any extended length bytes, so it must be read
                // here, ahead of ReadLength.
                tagType = this.rdr.ReadByte();
            }

            if (expectedTagNumber != tagType)
            {
                throw new BACnetException("The BACnetReader expected a tag number of " + expectedTagNumber.ToString() + ", but we read " + tagType.ToString(), this.BaseStream);
            }

            var userInt = ((Tag.ClassMask & headerByte) >> 3);
            // The class is checked only after the tag number, so an application tag with a
            // mismatched number is reported as a tag number error.
            if (userInt != 1)
            {
                throw new BACnetException("The BACnetReader expected a Context-Specific class tag, but the tag was Application.", this.BaseStream);
            }

            var lvt = (byte) (Tag.LVTMask & headerByte);

            // 5 is left out because it means an extended length byte follows; 6 and 7 are returned
            // as they are so that the open and close checks can tell them apart.
            if ((lvt == Tag.Open) || (lvt == Tag.Close) || (lvt < Tag.ExtendedLVT)) // If these cases we know the length
            {
                //no further length is needed for these tags
                return lvt;
            }
            else
            {
                return ReadLength(lvt);
            }
        }

        /// <summary>Given a Length Value,read an extended length if needed.</summary>
        /// 
        ///<param name='lvt'>A LengthValueType</param>
        /// <returns> The length.</returns>
        private uint ReadLength(byte lvt)
        {
            if (lvt < Tag.ExtendedLVT) // LVT was stored in the head byte
            {
                return lvt;
            }

            // An extended length byte from 0 to 253 is the length itself; 254 means two more bytes
            // follow, and 255 means four more. For example, FE 01 2C gives a length of 300.
            var extLengthVal = this.rdr.ReadByte();

            if (extLengthVal < Tag.ExtendedLength16)
            {
                return extLengthVal;
            }
            if (extLengthVal == Tag.ExtendedLength16)
            {
                return ReadBigEndianUnsigned(2); // We are reading an unsigned
            }
            else
            {
                return ReadBigEndianUnsigned(4);
            }
        }

        ///<summary>Reads a Big Endian encoded Signed Integer</summary>
        ///
        ///<param name='numOfBytes'> Size of encoded signed integer (minimum is 1
        /// byte, maximum is 4 bytes).</param>
        ///
        /// <returns> The value.</returns>
        protected Int32 ReadBigEndianSigned(Int32 numOfBytes)
        {
            if (numOfBytes >= 1 && numOfBytes <= 4)
            {
                if (numOfBytes == 1)
                {
                    // One byte needs no reordering; ReadSByte sign-extends it, so 0xFF gives -1.
                    return this.rdr.ReadSByte();
                }
                else if (this.IsLittleEndian)
                {
                    Int32 arraySize = numOfBytes;
                    if (numOfBytes == 3)
                    {
                        // Three bytes are padded to four so that they can be read as an Int32;
                        // buf[3] holds the sign extension.
                        arraySize = 4;
                    }
                    var buf = new byte[arraySize];
                    // The bytes are stored in reverse so that the most significant byte ends up at
                    // the highest index, the order BitConverter expects on a little-endian
                    // machine.
                    for (var i = (numOfBytes - 1); i >= 0; i--) // Read backwards since this is BigEndian
                    {
                        buf[i] = this.rdr.ReadByte();
                    }
                    if (numOfBytes == 2)
                    {
                        return BitConverter.ToInt16(buf, 0);
                    }
                    else if (numOfBytes == 3)
                    {
                        // The top bit of the most significant byte gives the sign. For example, FF
                        // FF FE becomes FE FF FF FF, which is -2.
                        if ((buf[2] & (0x80)) == 0x80) //The 3rd byte is Negative so we have to append
                        {
                            buf[3] = 0xFF;
                        }
                        else
                        {
                            buf[3] = 0x00;
                        }
                        return BitConverter.ToInt32(buf, 0);
                    }
                    else if (numOfBytes == 4)
                    {
                        return BitConverter.ToInt32(buf, 0);
                    }
                }
                // This is reached only when IsLittleEndian is false, because every little-endian
                // branch returns first.
                throw new NotSupportedException("This method is not supported on Big Endian Architecture");
            }
            throw new BACnetException("Attempted to read a signed value, but found a tag that indicated the length of the value was less than 1 byte or larger than 4 bytes which is not supported. This indicates bad data or an attempt to read the wrong type of value.", this.BaseStream);
        }

        /// <summary> Gets if this machine uses a Little Endian Architecture or not</summary> <value> true if this machine uses a Little Endian Architecture. </value>
        protected virtual bool IsLittleEndian
        {
            get
            {
                // This is virtual so that a derived reader can change the byte-order path that the
                // integer readers take.
                return BitConverter.IsLittleEndian;
            }
        }

        ///<summary>
        /// Reads a Big Endian encoded Unsigned Integer.
        ///</summary>
        ///
        ///<param name='numOfBytes'> Number of bytes in value.</param>
        /// <returns> The value.</returns>
        protected UInt32 ReadBigEndianUnsigned(Int32 numOfBytes)
        {
            if (numOfBytes >= 1 && numOfBytes <= 4)
            {

                if (this.IsLittleEndian)
                {
                    Int32 arraySize = numOfBytes;
                    if (numOfBytes == 3)
                    {
                        // The fourth byte stays zero, so for example 01 00 00 reads as 65536.
                        arraySize = 4;
                    }
                    var buf = new byte[arraySize];
                    for (var i = (numOfBytes - 1); i >= 0; i--) // Read backwards since this is BigEndian
                    {
                        buf[i] = this.rdr.ReadByte();
                    }
                    if (numOfBytes == 1)
                    {
                        return (UInt32) buf[0];
                    }
                    else if (numOfBytes == 2)
                    {
                        return (UInt32) BitConverter.ToUInt16(buf, 0);
                    }
                    else if (numOfBytes == 3)
                    {
                        buf[3] = 0x00;
                        return BitConverter.ToUInt32(buf, 0);
                    }
                    else if (numOfBytes == 4)
                    {
                        return BitConverter.ToUInt32(buf, 0);
                    }
                }
                throw new NotSupportedException("This method is not supported on Big Endian Architecture");
            }
            throw new BACnetException("Attempted to read an unsigned value, but found a tag that indicated the length of the value was less than 1 byte or larger than 4 bytes which is not supported. This indicates bad data or an attempt to read the wrong type of value.", this.BaseStream);
        }

        /// <summary> Reads a string.</summary>
        ///
        /// <exception cref="BACnetException">Thrown when we haven't implemented the string
        /// encoding.</exception>
        /// <param name="length">The length.</param> <returns>The next string in this structure.</returns>
        private String ReadString(uint length)
        {
            var encoding = (CharacterSet) rdr.ReadByte();
            Encoding enc;
            // The offset counts the bytes of the string's length that are already taken by the
            // character set prefix: 1 for the set byte, or 3 when a two-byte code page number
            // follows it.
            uint offset = 1;
            switch (encoding)
            {
                case CharacterSet.ANSI_X3_4:
                    // The ANSI_X3_4 set is decoded as strict UTF-8 (no byte order mark, throws on
                    // invalid bytes), so a failure can trigger the fallback below.
                    enc = new UTF8Encoding(false, true);
                    break;
                case CharacterSet.ISO_10646_UCS_4:
                case CharacterSet.ISO_10646_UCS_2:
                    // Both UCS-4 and UCS-2 are decoded as big-endian UTF-16 with no byte order
                    // mark.
                    enc = new UnicodeEncoding(true, false);
                    break;
                case CharacterSet.IBM_Microsoft_DBCS:
                    offset = 3;
                    var buf = new byte[2];
                    // The code page number is big-endian; it is swapped into little-endian order
                    // for BitConverter.
                    if (this.IsLittleEndian)
                    {
                        buf[1] = this.rdr.ReadByte();
                        buf[0] = this.rdr.ReadByte();
                    }
                    else
                    {
                        throw new NotSupportedException("This method is not supported on Big Endian Architecture when using IBM_Microsoft_DBCS encoding");
                    }
                    // GetEncoding throws if the code page number is not available on this machine.
                    enc = Encoding.GetEncoding(BitConverter.ToInt16(buf, 0));
                    break;
                default:
                    throw new BACnetException("This BACnetReader does not (currently) support char strings encoded using " + encoding.ToString(), this.BaseStream);
            }
            // The cast to long keeps a length smaller than the offset negative instead of
            // wrapping, so that case passes the check and then fails at ReadBytes.
            this.EnsureAvailable((long) length - offset);
            var stringVal = this.rdr.ReadBytes((int) (length - offset));
            String result = String.Empty;
            
            try
            {
                result = enc.GetString(stringVal, 0, stringVal.Length);
            }
            catch (Exception)
            {
                // Attempt to fallback to windows codepage
                if (encoding == CharacterSet.ANSI_X3_4 && FallbackCodePageSupported)
                {
                    enc = Encoding.GetEncoding(this.FallbackCodePage);
                    result = enc.GetString(stringVal, 0, stringVal.Length);
                }
                else
                {
                    throw;
                }
            }

            return result;
        }

        /// <summary> Reads a null value.</summary>
        ///
        /// <exception cref="BACnetException">Thrown when attempting to read a null value, but the
        /// length is not 0.</exception>
        /// <param name="length">The length.</param>
        private static void ReadNull(UInt32 length)
        {
            if (length != 0)
            {
                throw new BACnetException(string.Format("Attempted to read a null value, but the length specified was {0} not 0", length));
            }
        }

        ///<summary>Returns a Real.</summary>
        ///
        ///<exception cref="BACnetException">Thrown when the tag length wasn't 4.</exception>
        ///<param name="length">The tag length (which should be 4).</param> <returns>The value.</returns>
        private float ReadReal(UInt32 length)
        {
            if (length != 4)
            {
                throw new BACnetException(string.Format("Attempted to read a context specific real, but the length specified was {0} not 4", length));
            }
            byte[] buf = this.rdr.ReadBytes(4);
            // BACnet reals are big-endian IEEE 754, so the bytes are reversed on little-endian
            // machines.
            if (BitConverter.IsLittleEndian)
            {
                Array.Reverse(buf, 0, 4);
            }
            return BitConverter.ToSingle(buf, 0);
        }

        ///<summary>Returns an Extended Float.</summary>
        ///
        ///<exception cref="BACnetException">Thrown when the value length wasn't 8.</exception>
        ///<param name="length">The value length.</param> <returns>The value.</returns>
        private double ReadDouble(UInt32 length)
        {
            if (length != 8)
            {
                throw new BACnetException(string.Format("Attempted to read a double, but the specified length was {0}, not 8", length));
            }
            byte[] buf = this.rdr.ReadBytes(8);
            if (BitConverter.IsLittleEndian)
            {
                Array.Reverse(buf, 0, 8);
            }
            return BitConverter.ToDouble(buf, 0);
        }

        /// <summary> Reads an octet string.</summary>
        /// <param name="length">The value length.</param> <returns>The octet string.</returns>
        private OctetString ReadOctetString(uint length)
        {
            this.EnsureAvailable(length);
            var bytes = this.rdr.ReadBytes((int) length);
            return new OctetString(bytes);
        }

        /// <summary> Reads a bit string.</summary>
        /// <param name="length">The value length.</param> <returns>The bit string.</returns>
        private BitString ReadBitString(uint length)
        {
            // The first content byte counts the unused bits in the last octet; the rest of the
            // length is the bit data.
            var unusedBits = this.rdr.ReadByte();
            // For a length of 0, the cast to long keeps the check at -1 instead of wrapping to a
            // very large unsigned value.
            this.EnsureAvailable((long) length - 1);
            var buf = this.rdr.ReadBytes((int) (length - 1));

            return new BitString(buf, unusedBits);
        }

        /// <summary> Checks that the given number of bytes remains in the buffer.</summary>
        /// <exception cref="BACnetException">Thrown when fewer bytes remain.</exception>
        /// <param name="count">The number of bytes about to be read.</param>
        private void EnsureAvailable(long count)
        {
            // This uses the underlying stream directly, so it covers all remaining bytes of the
            // shared buffer, not just one structure.
            if (count > this.rdr.BaseStream.Length - this.rdr.BaseStream.Position)
            {
                throw new BACnetException("A tag specified a length longer than the available number of bytes", this.BaseStream);
            }
        }

        ///<summary>Read four bytes(Year,Month,DayOfMonth,DayOfWeek) and return a BACnetDate</summary>
        /// <exception cref="BACnetException">Thrown when we expect the next element to be a Date, but it
        /// wasn't 4 bytes long.</exception>
        /// <param name="length">The expected Length of the Date.</param> <returns>A BACnetDate.</returns>
        private BACnetDate ReadDate(uint length)
        {
            if (length != 4)
            {
                throw new BACnetException(string.Format("Attempted to read a date value, but the specified length was {0} not 4.", length));
            }

            var year = this.rdr.ReadByte();
            var month = this.rdr.ReadByte();
            var dayOfMonth = this.rdr.ReadByte();
            var dayOfWeek = this.rdr.ReadByte();

            // The bytes are passed on as they are; the year byte is not converted to a calendar
            // year here.
            return new BACnetDate(year, month, dayOfMonth, dayOfWeek);
        }

        /// <summary> Reads four bytes (in big endian) and return a BacnetTime object.</summary>
        ///
        /// <exception cref="BACnetException">Thrown when the length is incorrect.</exception>
        /// <param name="length">Length of the value.</param>
        /// <returns>A BacnetTime Object.</returns>
        private BACnetTime ReadTime(uint length)
        {
            if (length != 4)
            {
                throw new BACnetException(string.Format("Attempted to read a time value, but the specified length was {0} not 4.", length));
            }

            var hour = this.rdr.ReadByte();
            var minute = this.rdr.ReadByte();
            var second = this.rdr.ReadByte();
            var hundredth = this.rdr.ReadByte();

            // The bytes are not range-checked, so 255 (unspecified) and other out-of-range values
            // are kept as they are.
            return new BACnetTime(hour, minute, second, hundredth);
        }

        ///<summary>Read four bytes and return an ObjectIdentifier.</summary>
        /// <exception cref="BACnetException">Thrown when the ObjectIdentifier is
        /// not 4 bytes long.</exception>
        /// <param name="length">The length of the ObjectIdentifier in the buffer (should be 4).</param> <returns>An
        /// Object Identifier.</returns>
        private ObjectIdentifier ReadObjectIdentifier(uint length)
        {
            if (length != 4)
            {
                throw new BACnetException(string.Format("Attempted to read an ObjectIdentifier but the specified length was {0} not 4", length));
            }
            // An object identifier is always a four-byte big-endian value; splitting it into type
            // and instance is left to ObjectIdentifier.
            return ObjectIdentifier.FromUInt32(this.ReadBigEndianUnsigned(4));
        }
    }
}
