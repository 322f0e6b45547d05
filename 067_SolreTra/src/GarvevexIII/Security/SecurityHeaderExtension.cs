/*
 * Hooks into the client SOAP pipeline to add an FFI header to outgoing requests that lack one.
 * ChainStream swaps the network stream for a memory buffer. Before serialisation the existing
 * headers are scanned for FFI. After serialisation the header is spliced into the XML text, and
 * the buffer is copied to the real stream. On the response side, the incoming stream is copied
 * into the buffer for deserialisation. The headerFFIFound and typeIsResponse fields carry state
 * between these stages.
 */
using System;
using System.Web.Services.Protocols;
using System.Xml;
using System.IO;

namespace SolreTra.GarvevexIII.Security
{
    public class SecurityHeaderExtension : SoapExtension
    {
        Stream _oldStream;
        Stream _newStream;
        /// <summary>
        /// Set by CheckForFFI in BeforeSerialize and read in AfterSerialize, so those two stages
        /// must run in that order on the same instance.
        /// </summary>
        bool headerFFIFound = false;
        /// <summary>
        /// Becomes true once a response stage is reached, after which the request-only branches are
        /// skipped.
        /// </summary>
        bool typeIsResponse = false;

        public override object GetInitializer(LogicalMethodInfo methodInfo, SoapExtensionAttribute attribute)
        {
            return null;
        }

        public override object GetInitializer(Type obj)
        {
            headerFFIFound = false;
            typeIsResponse = false;
            return null;
        }

        public override void Initialize(object initializer)
        {
            headerFFIFound = false;
            typeIsResponse = false;
        }

        /// <summary>
        /// _oldStream is the stream the framework reads or writes. The returned memory stream is
        /// what the serializer actually uses, so every message passes through CopyStream.
        /// </summary>
        public override Stream ChainStream(Stream stream)
        {
            _oldStream = stream;
            _newStream = new MemoryStream();
            return _newStream;
        }

        public override void ProcessMessage(SoapMessage message)
        {
            switch (message.Stage)
            {
                case SoapMessageStage.BeforeSerialize:
                    if ((message is SoapClientMessage) && (!typeIsResponse))
                    {
                        CheckForFFI(message);
                    }

                    break;
                case SoapMessageStage.AfterSerialize:
                    if ((message is SoapClientMessage) && (!typeIsResponse))
                    {
                        // The buffer is passed by ref, so AddFFIHeader can replace the _newStream
                        // field itself with the rewritten stream. The copy below then sends the
                        // modified XML.
                        AddFFIHeader(ref _newStream, ref message);
                    }
                    /* Send the XML to the web service proxy via the modified stream */
                    this.CopyStream(_newStream, _oldStream, false);
                    break;
                case SoapMessageStage.BeforeDeserialize:
                    // The response bytes are copied into the buffer so the deserializer reads them
                    // from memory.
                    typeIsResponse = true;
                    /* Get the XML from the web service via the original stream */
                    this.CopyStream(_oldStream, _newStream, true);
                    break;
                case SoapMessageStage.AfterDeserialize:
                    typeIsResponse = true;
                    break;
            }
        }

        private void CheckForFFI(SoapMessage message)
        {
            headerFFIFound = false;
            // Only SoapUnknownHeader entries are checked, and the name match ignores case, so
            // "ffi" also counts.
            if ((message != null) && (message.Headers != null))
            {
                for (int i = 0; i < message.Headers.Count; i++)
                {
                    if (message.Headers[i] != null)
                    {
                        SoapUnknownHeader header = message.Headers[i] as SoapUnknownHeader;
                        if (header != null)
                        {
                            if (String.Compare(header.Element.Name, "FFI", true) == 0)
                            {
                                headerFFIFound = true;
                                break;
                            }
                        }
                    }
                }
            }
        }

        private void AddFFIHeader(ref Stream message, ref SoapMessage soapMessage)
        {
            if (!headerFFIFound)
            {
                XmlNode node = null;
                // The CRC is computed from the serialised stream before the header is inserted.
                node = SecurityUtils.ConstructFFIXmlHeader(GetDateTime(soapMessage), SecurityUtils.GetCRCForBody(message));
                if (node != null)
                {
                    string header = node.OuterXml;
                    if (!header.Equals(String.Empty))
                    {
                        int[] environmentMarkers, headerMarkers;
                        string sMessage = StringUtils.ConvertToString(ref message);

                        // Find the position tags for the SOAP Envelope
                        environmentMarkers = StringUtils.GetXmlElementMarkerPositions(ref sMessage, "Envelope");

                        // As the substrings below use them, marker [0] starts the opening tag, [1]
                        // is the first character after it, [2] is the last character before the
                        // closing tag, and [3] ends the closing tag. All four must be found to
                        // proceed.
                        if ((environmentMarkers[0] >= 0) && (environmentMarkers[1] > 0) && (environmentMarkers[2] > 0) && (environmentMarkers[3] > 0))
                        {
                            //  attempt to find a header tag within the envelope
                            string environment = sMessage.Substring(environmentMarkers[1], environmentMarkers[2] - environmentMarkers[1] + 1);
                            headerMarkers = StringUtils.GetXmlElementMarkerPositions(ref environment, "Header");
                            if ((headerMarkers[0] >= 0) && (headerMarkers[1] > 0) && (headerMarkers[2] > 0) && (headerMarkers[3] > 0))
                            {
                                // Header markers are relative to the envelope content, which
                                // starts at environmentMarkers[1]. For example, with [1]=41 and
                                // header [1]=10, the FFI text goes in at 51, as Header's first
                                // child.
                                sMessage = sMessage.Insert(environmentMarkers[1] + headerMarkers[1], header);
                            }
                            else
                            {
                                // get the namespace prefix on the Envelope just in case we need it
                                string prefix = String.Empty;
                                // Rebuilds an empty Envelope element from its open and close tags
                                // so XmlDocument can read the namespace prefix.
                                string startEnvelope = sMessage.Substring(environmentMarkers[0], environmentMarkers[1] - environmentMarkers[0]) + sMessage.Substring(environmentMarkers[2] + 1, environmentMarkers[3] - environmentMarkers[2]);
                                XmlDocument xml = new XmlDocument();
                                xml.LoadXml(startEnvelope);
                                if (String.Compare(xml.DocumentElement.LocalName, "Envelope", true) == 0)
                                {
                                    prefix = xml.DocumentElement.Prefix;
                                }

                                // Insert the Header tag
                                string sHeaderTag = "Header";
                                if (!prefix.Equals(String.Empty))
                                {
                                    sHeaderTag = prefix + ":Header";
                                }

                                string sNewHeader = "<" + sHeaderTag + ">" + header + "</" + sHeaderTag + ">";

                                // A Header found only by its outer bounds is removed, so the new
                                // Header element replaces it.
                                if ((headerMarkers[0] >= 0) && (headerMarkers[3] > 0))
                                {
                                    sMessage = sMessage.Remove(environmentMarkers[1] + headerMarkers[0], headerMarkers[3] - headerMarkers[0] + 1);
                                }

                                // The new Header is placed directly after the Envelope's opening
                                // tag, ahead of the Body.
                                sMessage = sMessage.Insert(environmentMarkers[1], sNewHeader);
                            }

                            // Convert the string back to a stream, and reset the stream position if we can or needed to properly do the rest of the work
                            message = StringUtils.ConvertToStream(ref sMessage);
                            // The position is left at the end, as the serializer would have left
                            // it.
                            if (message.CanSeek)
                            {
                                message.Seek(0, SeekOrigin.End);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the internal clock of the proxy when it provides one. Otherwise the current UTC time is used.
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private DateTime GetDateTime(SoapMessage message)
        {
            DateTime date = TimeStamp.DateTimeUtcNow;

            // Any failure reading the client's clock is ignored, and the UTC time taken above is
            // used instead.
            try
            {
                SoapClientMessage clientMessage = message as SoapClientMessage;
                if (clientMessage != null)
                {
                    IRemoteClock clock = clientMessage.Client as IRemoteClock;
                    if (clock != null)
                    {
                        date = clock.InternalClock.CurrentTime;
                    }
                }
            }
            catch (Exception)
            {
            }

            return date;
        }

        private void CopyStream(Stream fromStream, Stream toStream, bool incoming)
        {
            long iStreamFromPosition = 0;
            if (fromStream.CanSeek)
            {
                iStreamFromPosition = fromStream.Position;
                fromStream.Position = 0;
            }

            if (toStream.CanSeek)
            {
                toStream.Position = 0;
            }

            // The reader and writer are not disposed, which would close the streams they wrap.
            // WriteLine appends a line break after the copied text.
            StreamReader sr = new StreamReader(fromStream);
            StreamWriter sw = new StreamWriter(toStream);
            sw.WriteLine(sr.ReadToEnd());
            sw.Flush();

            // The target stream gets the source's original position. For an outgoing buffer at its
            // end, this leaves the target positioned after the written data.
            if (fromStream.CanSeek)
            {
                //for single threaded environments, put stream back in it's original position
                fromStream.Position = iStreamFromPosition;
                if (toStream.CanSeek)
                {
                    toStream.Position = iStreamFromPosition;
                }
            }
            else if (toStream.CanSeek)
            {
                // With a non-seekable source, incoming data is rewound so deserialisation starts
                // at the beginning. Outgoing data is left at the end.
                if (incoming)
                {
                    toStream.Seek(0, SeekOrigin.Begin);
                }
                else
                {
                    toStream.Seek(0, SeekOrigin.End);
                }
            }
        }
    }
}
