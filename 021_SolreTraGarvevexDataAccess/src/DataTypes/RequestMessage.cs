/*
 * Carries a request mode, a session id and one function instance, and converts them to and from
 * XML by hand through IXmlSerializable. WriteXml nests a Request element with Mode and SessionId
 * attributes inside requestMessage and lets the function write itself. ReadXml expects the same
 * shape, turns the Mode number back into the request type and reads Function elements up to the
 * closing Request tag. Failures in reading surface to the caller as XmlException.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	public class RequestMessage : IXmlSerializable
	{
		private DataSourceAddressResolution.RequestType requestType = DataSourceAddressResolution.RequestType.Unknown;
		private string sessionId = "";
		private FunctionInstance function;

		#region constructor(s)
		public RequestMessage()
		{
		}
		#endregion

		#region properties

		public DataSourceAddressResolution.RequestType ReqType
		{
			get { return requestType; }
			set { requestType = value; }
		}

		/// <summary>
		/// Maps the request type to the text used in the Mode attribute, for example Simulation
		/// gives "3" and Unknown gives "5"; a value not listed in the switch gives an empty string.
		/// </summary>
		public string ReqTypeNumber
		{
			get
			{
				string temp = "";
				//"0 for Online (default), 1 for Offline, 2 for static, and 3 for simulation"
				switch(requestType)
				{
					case DataSourceAddressResolution.RequestType.Online:
						temp = "0";
						break;
					case DataSourceAddressResolution.RequestType.Offline:
						temp = "1";
						break;
					case DataSourceAddressResolution.RequestType.StaticData:
						temp = "2";
						break;
					case DataSourceAddressResolution.RequestType.Simulation:
						temp = "3";
						break;
					case DataSourceAddressResolution.RequestType.MockMce:
						temp = "4";
						break;
					case DataSourceAddressResolution.RequestType.Unknown:
						temp = "5";
						break;
				}
				
				return temp;
			}
		}

		public string SessionId
		{
			get { return sessionId; }
			set { sessionId = value; }
		}

		public FunctionInstance Func
		{
			get { return function; }
			set { function = value; }
		}

		#endregion

		#region IXmlSerializable Members
		/// <summary>
		/// Returning null means no schema is supplied for this hand-written format.
		/// </summary>
		public XmlSchema GetSchema()
		{
			return null;
		}

		/// <summary>
		/// Opens both requestMessage and Request and closes both here. Function must be
		/// set, or Serialize is called on null.
		/// </summary>
		void IXmlSerializable.WriteXml(XmlWriter wrtr)
		{
			wrtr.WriteStartElement("requestMessage");
			wrtr.WriteStartElement("Request");
			wrtr.WriteAttributeString("Mode",ReqTypeNumber);
			wrtr.WriteAttributeString("SessionId", SessionId);
			function.Serialize(wrtr);
			
			wrtr.WriteEndElement();
			wrtr.WriteEndElement();
		}

		void IXmlSerializable.ReadXml(XmlReader rdr)
		{
			try
			{
				if(!rdr.IsStartElement("requestMessage"))
				{
					throw new ApplicationException("The root element of the XML string passed to this method " +
						"is expected to be <requestMessage>", null);
				}

				// Move to Request element
				rdr.Read();
				rdr.MoveToContent();
				// Note: this code only allows 1 request per message.
				rdr.Read();
				rdr.MoveToContent();
				// After the two Read and MoveToContent steps the reader sits on Request, the first
				// content child of requestMessage; a missing Mode is reported as malformed.
				string temp = rdr.GetAttribute("Mode");
				if(temp == null)
					throw new ApplicationException("XML is malformed. A request element is missing a mode attribute.");
				// The parsed number is cast to the enum as it stands, so "3" gives Simulation and
				// "0" gives Online.
				int mode = (int)ushort.Parse(temp);
				// "0 for Online (default), 1 for Offline, 2 for static, and 3 for simulation"
				requestType = (DataSourceAddressResolution.RequestType)mode;
				
				sessionId = rdr.GetAttribute("SessionId");

				// An empty Request element has no children, so no function is read and the field
				// keeps whatever it held before.
				if( !rdr.IsEmptyElement )
				{
				    while(rdr.Read())
				    {
					    #region if is "function element"
					    if(rdr.IsStartElement("Function"))
					    {
						    try
						    {
							    // If several Function elements appear, each replaces the previous
							    // one, so the last one wins.
							    function = FunctionInstance.Deserialize(rdr);
						    }
						    catch(XmlException ex)
						    {
							throw new ApplicationException(ex.Message);
						    }
					    }
					    #endregion if is start of function

					    rdr.MoveToContent();
					    // The loop ends only once the closing Request tag is consumed, leaving the
					    // reader past it.
					    if(rdr.NodeType == XmlNodeType.EndElement &&
						    rdr.LocalName == "Request"			     )
					    {
						    rdr.ReadEndElement();
						    break;
					    }
				    }
			    }
			}
			catch(XmlException ex)
			{
				// XmlException is wrapped with the original as inner exception;
				// ApplicationException, including those thrown above, becomes an XmlException
				// carrying only its message.
				throw new XmlException("This is not valid Request XML.", ex);
			}
			catch(ApplicationException ex)
			{
                throw new XmlException(ex.Message);
			}
		}
		#endregion
	}
}
