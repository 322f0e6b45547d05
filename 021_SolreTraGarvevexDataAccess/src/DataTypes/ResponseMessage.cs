/*
 * Wraps one response value and writes it as a Response element through the shared Garvevex value
 * serializer; reading expects an InvokeRequestResult root, steps into its Response element and
 * deserializes the nested value back into Response.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	public class ResponseMessage : CustomSerializableObject, IXmlSerializable
	{
		private object response;

		#region constructors

		public ResponseMessage()
		{
		}

		#endregion

		#region properties

		public object Response
		{
			get { return response; }
			set { response = value; }
		}

		#endregion

		#region IXmlSerializable Members

		void IXmlSerializable.WriteXml(XmlWriter writer)
		{
			writer.WriteRaw("");
			writer.WriteStartElement("Response");
            CustomSerializableObject.SerializeGarvevexValue(response, writer);
			writer.WriteEndElement();
		}

		void IXmlSerializable.ReadXml(XmlReader rdr)
		{
			// Unlike RequestMessage, this reports a wrong root as ApplicationException rather than
			// XmlException.
			if(!rdr.IsStartElement("InvokeRequestResult"))
			{
				throw new ApplicationException("The root element of the XML string passed to this method " +
					"is expected to be <InvokeRequestResult>",null);
			}

			// ReadXml to <Response>
			rdr.Read();
			rdr.MoveToContent();
			// Move past <Response> element and into the nested element.
			rdr.Read();
			rdr.MoveToContent();
			Response = CustomSerializableObject.DeserializeGarvevexValue(rdr);
		}
		#endregion
	}
}
