using SolreTra.Garvevex.HelperClasses;
using SolreTra.Garvevex.WebReferences;
using SolreTra.Garvevex.WebServices;
using SolreTra.Garvevex.WebServices.Interfaces;
using SolreTra.GarvevexIII.Security;
using System.Xml;

namespace SolreTra.Garvevex.Security
{
	/// <summary>
	/// Historical Data Common Proxy which adds a secure header.
	/// </summary>
	/// <remarks>Although this class is sealed, if you change the public behaviors the interface will need to change.</remarks>
	public sealed class SecureHistoricalDataCommonProxy : SecureWebServiceProtocol, IAsyncHistoricalDataCommon
	{
		readonly HistoricalDataCommonProxy historicalDataCommonProxy;

		/// <summary>
		/// Constructor
		/// </summary>
		public SecureHistoricalDataCommonProxy() : this(string.Empty)
		{ }

		/// <summary>
		/// Consructor
		/// </summary>
		/// <param name="hostName"></param>
		/// <param name="port"></param>
		public SecureHistoricalDataCommonProxy(string hostName, ushort port) : this(hostName)
		{
			Port = port;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="hostName"></param>
		public SecureHistoricalDataCommonProxy(string hostName) : base(new HistoricalDataCommonProxy())
		{
			Hostname = hostName;
			historicalDataCommonProxy = (HistoricalDataCommonProxy)proxyClass;
		}

		/// <summary>
		/// Get Trend Samples.
		/// </summary>
		/// <param name="reference"></param>
		/// <param name="request"></param>
		/// <returns></returns>
		public XmlNode GetTrendSamples(string reference, XmlNode request)
		{
			AddSoapHeader();
			return historicalDataCommonProxy.GetTrendSamples(reference, request);
		}
	}
}
