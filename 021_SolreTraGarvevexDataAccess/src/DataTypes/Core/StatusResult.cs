using System;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>
    /// Outcome of a request: a status code and a note, written as &lt;StatusResult&gt;.
    /// </summary>
    [Serializable]
    public class StatusResult
    {
        public StatusResult() { }

        public StatusResult(Status code) { Code = code; }

        public StatusResult(Status code, string note) { Code = code; Note = note; }

        public StatusResult(StatusResult other) { Code = other.Code; Note = other.Note; FailedObject = other.FailedObject; FailedProperty = other.FailedProperty; }

        [XmlIgnore]
        public Status Code { get; set; }

        /// <summary>The status name; success (0) reads "OK".</summary>
        [XmlAttribute("Name")]
        public string Name
        {
            get { return CodeNumber == 0 ? "OK" : Code.ToString(); }
            set { }
        }

        [XmlElement("Note")]
        public string Note { get; set; }

        /// <summary>The reference (text or DataReference) the failure is about.</summary>
        [XmlIgnore]
        public object FailedObject { get; set; }

        /// <summary>The property the failure is about.</summary>
        [XmlIgnore]
        public int FailedProperty { get; set; }

        /// <summary>The numeric code.</summary>
        [XmlAttribute("Code")]
        public ushort CodeNumber
        {
            get { return (ushort)Code; }
            set { Code = (Status)value; }
        }

        /// <summary>
        /// Reads a write answer: a StatusResult, or a WritePropertyMultipleResult (StatusCode,
        /// FailedObject, FailedProperty) as the MCE and the supervisor give it.
        /// </summary>
        public static StatusResult DeserializeWriteResponse(string xml)
        {
            var doc = new XmlDocument { XmlResolver = null };
            doc.LoadXml(xml);
            var result = new StatusResult(Status.NoError);
            XmlNode node = doc.SelectSingleNode("//StatusResult");
            if (node != null)
            {
                XmlNode code = node.Attributes["Code"];
                if (code != null)
                    result.CodeNumber = ushort.Parse(code.Value, CultureInfo.InvariantCulture);
                result.Note = node.SelectSingleNode("Note")?.InnerText;
                return result;
            }
            XmlNode statusCode = doc.SelectSingleNode("//WritePropertyMultipleResult/StatusCode");
            if (statusCode != null && statusCode.InnerText != "0")
            {
                result.CodeNumber = ushort.Parse(statusCode.InnerText, CultureInfo.InvariantCulture);
                result.FailedObject = doc.SelectSingleNode("//WritePropertyMultipleResult/FailedObject")?.InnerText;
                int property;
                if (int.TryParse(doc.SelectSingleNode("//WritePropertyMultipleResult/FailedProperty")?.InnerText, out property))
                    result.FailedProperty = property;
            }
            return result;
        }

        public override string ToString()
        {
            return CodeNumber.ToString(CultureInfo.InvariantCulture) + " " + Note;
        }
    }
}
