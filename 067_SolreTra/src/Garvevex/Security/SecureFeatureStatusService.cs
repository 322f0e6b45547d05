using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using System;

namespace SolreTra.Garvevex.Security
{
	/// <summary>
	/// Feature status service with header.
	/// </summary>
	public sealed class SecureFeatureStatusService : SecureWebServiceProtocol, IAsyncFeatureStatusService
	{
		readonly FeatureStatusProxy featureStatusService;

		/// <summary>
		/// Constructor.
		/// </summary>
		public SecureFeatureStatusService() : this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
		{ }

		/// <summary>
		/// Constructor.
		/// </summary>
		public SecureFeatureStatusService(string targetHost, int targetPort) : base(new FeatureStatusProxy())
		{
			Hostname = targetHost;
			Port = targetPort;
			featureStatusService = (FeatureStatusProxy)proxyClass;
		}

		/// <summary>
		/// Calls GetFeatureStatus asynchronously.
		/// </summary>
		/// <param name="callback"></param>
		/// <param name="asyncState"></param>
		/// <returns></returns>
		public IAsyncResult BeginGetFeatureStatus(AsyncCallback callback, object asyncState)
		{
			return featureStatusService.BeginGetFeatureStatus(callback, asyncState);
		}

		/// <summary>
		/// EndGetFeatureStatus
		/// </summary>
		/// <param name="asyncResult"></param>
		/// <returns></returns>
		public long EndGetFeatureStatus(IAsyncResult asyncResult)
		{
			return featureStatusService.EndGetFeatureStatus(asyncResult);
		}
	}
}
