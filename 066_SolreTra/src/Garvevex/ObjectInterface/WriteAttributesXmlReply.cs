/*
 * Models a write-result reply exchanged as UTF-8 XML, with WritePropertyMultipleResult as the root
 * element and its five public properties as child elements of the same names. Encoding and
 * decoding come from the generic base.
 */
using System.Xml.Serialization;

namespace SolreTra.Garvevex.ObjectInterface
{
  /*
      <WritePropertyMultipleResult>
        <StatusCode>25</StatusCode>
        <FailedObject>AI:141</FailedObject>
        <FailedProperty>85</FailedProperty>
        <FailedIndex>65535</FailedIndex>
        <Note>Property can not be written</Note>
      </WritePropertyMultipleResult>     
  */

  [XmlRoot(ElementName = "WritePropertyMultipleResult")]
  public class WriteAttributesXmlReply : Utf8EncodedXmlBase<WriteAttributesXmlReply>
  {
    /// <summary>
    /// XmlSerializer needs this parameterless constructor to create instances during Decode.
    /// </summary>
    public WriteAttributesXmlReply()
    {
    }

    public WriteAttributesXmlReply(int statusCode, string failedObject, int failedProperty, int failedIndex, string note)
    {
      StatusCode = statusCode;
      FailedObject = failedObject;
      FailedProperty = failedProperty;
      FailedIndex = failedIndex;
      Note = note;
    }

    public int StatusCode { get; set; }
    public string FailedObject { get; set; }
    public int FailedProperty { get; set; }
    public int FailedIndex { get; set; }
    public string Note { get; set; }
  }
}
