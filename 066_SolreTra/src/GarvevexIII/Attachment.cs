/*
 * Holds annotation data attached to event and audit records and moves it between three forms: XML
 * text, an XmlNode wrapped in a result element, and a compact binary stream. Annotation serializes
 * itself with XmlSerializer, while its Save and Restore pair writes a presence flag followed by
 * the text only. DataWrapper gives a core data object an XML element name and forwards binary and
 * BACnet persistence to that object, using the same presence-flag scheme. MveAnnotation and
 * BoxObjects are plain containers.
 */
using System;
using System.Collections;
using System.IO;
using SolreTra.Garvevex.BACnet;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII
{
    [Serializable]
    [XmlRoot("annotation", Namespace = "http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable = false)]
    public class MveAnnotation
    {
        #region Fields
        [XmlElementAttribute("text")]
        public string Text = "";
        #endregion
    }

    [Serializable]
	[XmlRoot("annotation", Namespace = "http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable = false)]
    public class Annotation: System.Web.Services.Protocols.SoapHeader
	{
        /// <summary>
        /// Format template used by ToXmlNode; the placeholder receives the serialized annotation
        /// element.
        /// </summary>
        private const string ResultSuccess = "<result><success>{0}</success></result>";

        [XmlIgnore]
        public static string SchemaFile => "annotation.xsd";

        public override string ToString()
        {
            XmlSerializer xmlWithAnnotations = new XmlSerializer(typeof(Annotation));
            StringWriter textWriter = new StringWriter();
            xmlWithAnnotations.Serialize(textWriter, this);
            textWriter.Close();
            string s = textWriter.ToString();
            // Drops everything before the root element, such as the XML declaration the serializer
            // writes, so the result can be embedded inside another document.
            return s.Remove(0, s.IndexOf("<annotation"));
        }

        public static Annotation FromString(string xml)
        {
            XmlSerializer xmlWithAnnotations = new XmlSerializer(typeof(Annotation));
            StringReader textReader = new StringReader(xml);
            Annotation anno = (Annotation)xmlWithAnnotations.Deserialize(textReader);
            textReader.Close();
            return anno;
        }

        public System.Xml.XmlNode ToXmlNode()
        {
            // Produces markup of the form result, success, annotation and returns the outer result
            // element from a fresh XmlDocument.
            string result = String.Format(ResultSuccess, ToString());
            System.Xml.XmlDocument document = new System.Xml.XmlDocument();
            document.LoadXml(result);
            return document.DocumentElement;
        }

		
		/// <summary>
		/// Writes only a presence flag and Text, so User, UniqueIdentifier, Action,
		/// AnnotationTimestamp and Signature are not kept across Save and Restore. A restored
		/// annotation has User set to "" and the other fields at their defaults.
		/// </summary>
		internal static void Save(Annotation annotation, BinaryWriter writer)
		{
			if (annotation == null)
			{
				writer.Write(false);
			}
			else
			{
				writer.Write(true);
				StringUtility.SaveString(annotation.Text, writer);
			}
		}
		
		internal static Annotation Restore(BinaryReader reader)
		{
			// Must read exactly what Save wrote: a false flag means null was saved, and nothing
			// else follows it.
			if (reader.ReadBoolean())
			{
				return new Annotation {Text = StringUtility.RestoreString(reader)};
			}

			return null;
		}
		#region Fields
		[XmlElementAttribute("user")]
        public String User = "";
        [XmlElementAttribute("text")]
        public String Text = "";
        [XmlElementAttribute("unique_identifier")]
        public String UniqueIdentifier;
        [XmlElementAttribute("action")]
        public ActionEnum Action;
        [XmlElementAttribute("annotation_timestamp")]
        public TimeStamp AnnotationTimestamp;
        [XmlElementAttribute("signature")]
        public AuditTrails.Signature Signature;
        
		#endregion
	}

    [Serializable]
    public abstract class DataReference : System.Runtime.Serialization.ISerializable
    {
	    public DataReference() {}

	    public DataReference(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
	    {}

	    public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {}
    }

    /// <summary>
    /// Wraps a data class to allow xml serialization.
    /// </summary>
    [Serializable]
    public class DataWrapper
    {
        public DataWrapper()
        {
            d = new GarvevexIII.CoreXmlDatatypes.data();
        }

        public DataWrapper(CoreXmlDatatypes.data dat)
        {
            d = dat;
        }

        #region Methods
        /// <summary>
        /// Writes false for a null wrapper; otherwise writes true followed by the wrapped data's
        /// own Save output.
        /// </summary>
        public static void Save( DataWrapper dw, BinaryWriter writer )
        {
            if ( dw == null )
            {
                writer.Write( false );
            }
            else
            {
                writer.Write(true);
                dw.d.Save( writer );
            }
        }
        public static DataWrapper Restore( BinaryReader reader )
        {
            if ( reader.ReadBoolean() )
            {
                // Relies on the default constructor having created d, which then fills itself from
                // the stream.
                DataWrapper dw = new DataWrapper();
                dw.d.Restore( reader );
                return dw;
            }
            else
                return null;
        }

        #endregion

        #region Fields
        /// <summary>
        /// The data object is serialized as an element named data in the Core namespace, not under
        /// the field name d.
        /// </summary>
        [XmlElementAttribute( ElementName = "data", Namespace = "http://solretra.com/GarvevexIII/2002/3/Core" )]
        public GarvevexIII.CoreXmlDatatypes.data d;
        #endregion

		#region BACnet encoding

	    public void Encode(BACnetWriter writer)
	    {
		    d.Encode(writer);
	    }

	    public static DataWrapper Decode(BACnetReader reader)
	    {
		    return new DataWrapper(CoreXmlDatatypes.data.Decode(reader));
	    }
	    #endregion
    }

    /// <summary>
    /// A SortedList with no added members; it keeps its entries ordered by key.
    /// </summary>
    public class BoxObjects : SortedList
    {
        public BoxObjects()
            : base()
        {
        }


    }
}
