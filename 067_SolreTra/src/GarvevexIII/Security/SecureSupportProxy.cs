/*
 * Wraps a SupportProxy web-service client so that each outgoing support call first runs
 * AddSoapHeader from the SecureWebServiceProtocol base and is then forwarded with its arguments
 * unchanged. Each constructor creates the SupportProxy, hands it to the base, and reads it back
 * from proxyClass into the support field. Synchronous calls return the raw XmlNode. The Begin
 * methods add the header before starting a call, and the End methods only collect its result. The
 * explicit ICommandServices members return the command view deserialized to XmlCommandView rather
 * than XML.
 */
using System;
using System.Xml;
using System.Web.Services;
using System.Web.Services.Protocols;
using SolreTra.Garvevex;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices;
using SolreTra.GarvevexIII.WebServices.Interfaces;

namespace SolreTra.GarvevexIII.Security
{
	public sealed class SecureSupportProxy : SecureWebServiceProtocol, IAsyncSupport, SolreTra.Garvevex.Commanding.ICommandServices
	{
		#region Private Fields

		/// <summary>
		/// Read back from proxyClass after the base constructor runs, so the cast there expects the
		/// SupportProxy that was passed to base.
		/// </summary>
		private readonly SupportProxy support;

		#endregion

		#region Public Properties

        public string SctArchiveName
        {
            get { return ((support.ArchiveValue == null) ? null : support.ArchiveValue.Name); }

            // Null clears the archive and sets IsSctUrl to false. Any other value sets IsSctUrl to
            // true and creates an Archive only if none exists, so later sets just rename the same
            // Archive.
            set
            {
                if (value == null)
                {
                    this.IsSctUrl = false;
                    support.ArchiveValue = null;
                    return;
                }

                this.IsSctUrl = true;
                if (support.ArchiveValue == null)
                    support.ArchiveValue = new SolreTra.GarvevexIII.WebServices.Archive();

                support.ArchiveValue.Name = value;
            }
        }

		#endregion

		#region Constructors

		/// <summary>
		/// Chains to the hostname constructor, giving an empty hostname and IsSctUrl false.
		/// </summary>
		public SecureSupportProxy()
			: this(string.Empty)
		{

		}

		/// <summary>
		/// The same isSctUrl flag goes both to the new SupportProxy and to the IsSctUrl property.
		/// </summary>
		public SecureSupportProxy(string hostName, bool isSctUrl)
			: base(new SupportProxy(isSctUrl))
		{
			support = (SupportProxy)proxyClass;
			Hostname = hostName;
            this.IsSctUrl = isSctUrl;
		}

		public SecureSupportProxy(string hostName)
			: this(hostName, false)
		{

		}

		/// <summary>
		/// Uses the parameterless SupportProxy and sets Port, but unlike the other constructors
		/// never assigns IsSctUrl.
		/// </summary>
		public SecureSupportProxy(string hostName, int port)
			: base(new SupportProxy())
		{

			support = (SupportProxy)proxyClass;
			Hostname = hostName;
			Port = port;

		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Calls AddSoapHeader immediately before forwarding, so the header is in place for this
		/// request. The other synchronous calls below follow the same pattern.
		/// </summary>
		public XmlNode GetClassInfo(int classID, string classVersion, int filter)
		{
			AddSoapHeader();
			return support.GetClassInfo(classID, classVersion, filter);
		}

		public XmlNode GetPropertyList(string reference, int classID, string classVersion, int filter)
		{
			AddSoapHeader();
			return support.GetPropertyList(reference, classID, classVersion, filter);
		}

		public XmlNode GetConfigView(string reference, int classID, string classVersion)
		{
			AddSoapHeader();
			return support.GetConfigView(reference, classID, classVersion);
		}

		public XmlNode GetCommandView(string reference)
		{
			AddSoapHeader();
			return support.GetCommandView(reference);
		}

		public XmlNode GetEnumSet(int setID)
		{
			AddSoapHeader();
			return support.GetEnumSet(setID);
		}

		public XmlNode GetEnumSetByCulture(int setId, string culture)
		{
			AddSoapHeader();
			return support.GetEnumSetByCulture(setId, culture);
		}

		public XmlNode GetPropertyCommandView(String reference, UInt16 property)
		{
			AddSoapHeader();
			return support.GetPropertyCommandView(reference, property);
		}

		public IAsyncResult BeginGetCommandView(String reference, AsyncCallback userCallback, Object userState)
		{
			AddSoapHeader();
			return support.BeginGetCommandView(reference, userCallback, userState);
		}

		/// <summary>
		/// Adds no header, because it only completes a call that BeginGetCommandView already
		/// started with one. XmlCereal turns the returned node into the typed view.
		/// </summary>
		SolreTra.GarvevexIII.CoreXmlDatatypes.XmlCommandView SolreTra.Garvevex.Commanding.ICommandServices.EndGetCommandView(IAsyncResult callersContext)
		{
			XmlNode result = support.EndGetCommandView(callersContext);
			return SolreTra.Garvevex.XmlCereal.Deserialize<SolreTra.GarvevexIII.CoreXmlDatatypes.XmlCommandView>(result);
		}

		/// <summary>
		/// Does the same as the public BeginGetCommandView, so callers using the interface also get
		/// the header.
		/// </summary>
		IAsyncResult SolreTra.Garvevex.Commanding.ICommandServices.BeginGetCommandView(String reference, AsyncCallback userCallback, Object userState)
		{
			AddSoapHeader();
			return support.BeginGetCommandView(reference, userCallback, userState);
		}

		/// <summary>
		/// Takes the IAsyncResult from BeginGetCommandView and sends nothing new, so it adds no
		/// header.
		/// </summary>
		public XmlNode EndGetCommandView(IAsyncResult userContext)
		{
			return support.EndGetCommandView(userContext);
		}

		public IAsyncResult BeginGetEnumSet(int setID, AsyncCallback userCallback, object userState)
		{
			AddSoapHeader();
			return support.BeginGetEnumSet(setID, userCallback, userState);
		}

		public XmlNode EndGetEnumSet(IAsyncResult userContext)
		{
			return support.EndGetEnumSet(userContext);
		}

		public IAsyncResult BeginGetEnumSetByCulture(int setId, string culture, AsyncCallback callback, object asyncState)
		{
			AddSoapHeader();
			return support.BeginGetEnumSetByCulture(setId, culture, callback, asyncState);
		}

		public XmlNode EndGetEnumSetByCulture(IAsyncResult asyncResult)
		{
			return support.EndGetEnumSetByCulture(asyncResult);
		}

		/// <summary>
		/// The IAsyncResult returned here is what EndGetPropertyList expects in order to fetch the
		/// XmlNode result.
		/// </summary>
		public IAsyncResult BeginGetPropertyList(string reference, int classID, string classVersion, int filter, AsyncCallback userCallback, object userState)
		{
			AddSoapHeader();
			return support.BeginGetPropertyList(reference, classID, classVersion, filter, userCallback, userState);
		}

		public XmlNode EndGetPropertyList(IAsyncResult userContext)
		{
			return support.EndGetPropertyList(userContext);
		}

		#endregion

	}
}
