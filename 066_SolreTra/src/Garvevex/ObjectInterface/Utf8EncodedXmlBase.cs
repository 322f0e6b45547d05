/*
 * Base for message types carried as UTF-8 XML. Encode serializes the derived object with
 * XmlSerializer into a string and returns its bytes without a byte order mark, and Decode parses
 * bytes back into TType.
 */
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.ObjectInterface
{
  public abstract class Utf8EncodedXmlBase<TType>
  {
    internal static XmlTextReader CreateReader(byte[] bytes)
    {
      return new SafeXmlTextReader(new StreamReader(new MemoryStream(bytes), Encoding.UTF8));
    }
    
    public byte[] Encode()
    {
      var xmlMessage = SerializeToString(this, typeof(TType));
      return new UTF8Encoding(false).GetBytes(xmlMessage);

    }

    public static TType Decode(byte[] payload)
    {
      var xmlReader = CreateReader(payload);
      var serializer = new XmlSerializer(typeof(TType));

      return (TType) serializer.Deserialize(xmlReader);
    }

    private static string SerializeToString(object obj, System.Type type)
    {
      var serializer = new XmlSerializer(type);
      var builder = new StringWriter();
      var writer = new XmlTextWriter(builder);
      // Writing an empty raw string moves the writer out of its start state, so the serializer
      // skips the XML declaration.
      writer.WriteRaw("");
      serializer.Serialize(writer, obj);
      writer.Close();
      builder.Close();
      return builder.ToString();
    }
  }
}
