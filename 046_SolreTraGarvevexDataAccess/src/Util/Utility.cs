/*
 * Gathers tracing and XML helpers. Trace filters by a caller-supplied TraceSwitch and passes on to
 * TraceRaw, which writes to the System.Diagnostics trace listeners. The serialize methods write
 * through XmlTextWriter into a StringWriter. SerializeToXmlNode reparses that output into a node,
 * and ReadInnerXml extracts the markup inside a string's root element.
 */
using SolreTra.Garvevex.DataAccess.Util;
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.Util
{
    internal static class Utility
    {
        internal static void Trace(TraceSwitch traceSwitch, TraceLevel traceLevel, string message, string className, string methodName)
        {
            // This uses the same level rule as the Trace class, but the limit comes from the
            // caller's switch, and there is no thread id and no file output.
            if (traceLevel > traceSwitch.Level)
            {
                return;
            }

            var messageToTrace = string.Format(CultureInfo.CurrentUICulture, "FCAccess - {0}.{1} - {2}", className, methodName, message);
            var traceLevelToTrace = traceLevel.ToString();

            TraceRaw(messageToTrace, traceLevelToTrace);
        }

        internal static void TraceRaw(string message, string category)
        {
            // System.Diagnostics.Trace
            System.Diagnostics.Trace.WriteLine(message, category);
        }

        internal static XmlNode SerializeToXmlNode(object obj, Type type)
        {
            var document = new XmlDocument();
            // The object is serialized to text and then parsed again. The returned root element
            // belongs to a new document, so callers must import it before adding it to another
            // one.
            document.LoadXml(SerializeToString(obj, type));
            return document.DocumentElement;
        }

        internal static string SerializeToString(params XmlNode[] nodes)
        {
            using (var stringWriter = new StringWriter())
            {
                using (var xmlTextWriter = new XmlTextWriter(stringWriter))
                {
                    // Nodes are written one after another, so several nodes give sibling fragments
                    // without a shared root.
                    foreach (XmlNode node in nodes)
                    {
                        node.WriteTo(xmlTextWriter);
                    }
                }

                stringWriter.Flush();

                return stringWriter.ToString();
            }
        }

        internal static string SerializeToString(object obj, Type type)
        {
            using (var stringWriter = new StringWriter())
            {
                // The XmlTextWriter is disposed before the buffer is read, so all pending output
                // is in the string.
                using (var xmlTextWriter = new XmlTextWriter(stringWriter))
                {
                    Serialize(obj, type, xmlTextWriter);
                }
                stringWriter.Flush();
                return stringWriter.ToString();
            }            
        }

        internal static void Serialize(object obj, Type type, XmlWriter xmlWriter)
        {
            var serializer = new XmlSerializer(type);

            // Write a null string first because this enables the XmlSerializer to omit the XML declaration:
            // example: <?xml version="1.0" encoding="utf-8"?>
            xmlWriter.WriteRaw(string.Empty);

            // A new XmlSerializer is created on every call, and the writer is flushed after each
            // object.
            serializer.Serialize(xmlWriter, obj);
            xmlWriter.Flush();
        }

        internal static string ReadInnerXml(string str)
        {
            string innerXml;
            using (var sr = new StringReader(str))
            {
                using (var reader = new XmlTextReader(sr))
                {
                    // This skips the declaration and whitespace to reach the root element. For
                    // "<a><b/></a>" the result is "<b/>".
                    reader.MoveToContent();

                    innerXml = reader.ReadInnerXml();
                }
            }

            return innerXml;
        }
    }
}
