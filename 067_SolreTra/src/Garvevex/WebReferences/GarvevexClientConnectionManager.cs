using System;
using System.Collections.Concurrent;
using System.Net;
using System.Net.Security;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using SolreTra.Garvevex.Logging;

namespace SolreTra.Garvevex.WebReferences
{
	/// <summary>
	/// A connection management class for Garvevex web references.
	/// Handles overriding Uri connections for a web request.
	/// </summary>
	public sealed class GarvevexClientConnectionManager
	{
		public static readonly GarvevexClientConnectionManager Instance = new GarvevexClientConnectionManager();

		GarvevexClientConnectionBehavior _garvevexClientConnectionBehavior;

		bool _requireTrust;

		ILog log = LogFactory.getInstance();

		/// <summary>
		/// Class constructor.
		/// Note that the only instance of GarvevexClientConnectionManager is static as
		///    we don't expect it to be created by our client.
		/// </summary>
		private GarvevexClientConnectionManager()
		{
			// Log the message about using the default behavior.
			log.Write(Level.Debug, "GarvevexClientConnectionManager - Using default override behavior for Uri override.");

			// Setup the handling of the remote certificate checks
			ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(GarvevexCertificateValidation);

			// Define the revocation checks that should be performed
			ServicePointManager.CheckCertificateRevocationList = true;

			// now that TLS 1.0 is fundamentally vulnerable in its customized implementation we will enforce TLS 1.2 going forward
			// this can not be moved.
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

			// Use the parallel https (default) behaviour until the client explicitly selects another behaviour
			UseHttpsOrHttpParallelConnectionBehavior();
		}

		/// <summary>
		/// Determines if the Uri should use http or https
		/// </summary>
		/// <param name="webRequestUri"></param>
		/// <returns></returns>
		public Uri OverrideUri(Uri webRequestUri)
		{
			if (_garvevexClientConnectionBehavior != null)
			{
				return _garvevexClientConnectionBehavior.OverrideUri(webRequestUri);
			}
			else
			{
				return webRequestUri;
			}
		}

		/// <summary>
		/// Indicates whether or not the GarvevexClientConnectionManager should only allow trusted server certificates
		/// </summary>
		public bool AllowOnlyTrustedServerCertificates
		{
			get { return _requireTrust; }
			set
			{
				_requireTrust = value;
				_garvevexClientConnectionBehavior.AllowOnlyTrustedServerCertificates = value;
			}
		}

		/// <summary>
		/// Get the scheme for the host
		/// </summary>
		/// <param name="host"></param>
		/// <returns></returns>
		public string GetSchemeForHost(string host)
		{
			return _garvevexClientConnectionBehavior.GetSchemeForHost(host);
		}

		/// <summary>
		/// Set the scheme for the host:port as a mapping
		/// </summary>
		/// <param name="host"></param>
		/// <param name="scheme"></param>
		public void SetSchemeForHost(string host, int port, string scheme)
		{
			_garvevexClientConnectionBehavior.SetSchemeForHost(host, port, scheme);
		}

		/// <summary>
		/// Gets the cert status (for the active connections) for a given host
		/// </summary>
		/// <param name="host"></param>
		/// <returns></returns>
		public GarvevexCertVerificationStatus GetCertStatusForHost(string host)
		{
			return _garvevexClientConnectionBehavior.GetCertStatusForHost(host);
		}

		/// <summary>
		/// Sets the cert status (for the current connection) for a given host
		/// </summary>
		/// <param name="host"></param>
		/// <param name="certStatus"></param>
		void SetCertStatusForHost(string host, GarvevexCertVerificationStatus certStatus)
		{
			_garvevexClientConnectionBehavior.SetCertStatusForHost(host, certStatus);
		}

		/// <summary>
		/// Sets the client connection behavior to use https if possible, followed by http, in that order, sequentially
		/// </summary>
		public void UseHttpsOrHttpSeriesConnectionBehavior()
		{
			if (!(_garvevexClientConnectionBehavior is HttpsOrHttpSeriesConnectionBehavior))
			{
				bool allowOnlyTrsutedServerCerts = AllowOnlyTrustedServerCertificates;
				_garvevexClientConnectionBehavior = new HttpsOrHttpSeriesConnectionBehavior();
				AllowOnlyTrustedServerCertificates = allowOnlyTrsutedServerCerts;
			}
		}

		/// <summary>
		/// Sets the client connection behavior to use https if possible, followed by http, (simultaneously chooses over parallel connections)
		/// </summary>
		public void UseHttpsOrHttpParallelConnectionBehavior()
		{
			if (!(_garvevexClientConnectionBehavior is HttpsOrHttpParallelConnectionBehavior))
			{
				bool allowOnlyTrsutedServerCerts = AllowOnlyTrustedServerCertificates;
				_garvevexClientConnectionBehavior = new HttpsOrHttpParallelConnectionBehavior();
				AllowOnlyTrustedServerCertificates = allowOnlyTrsutedServerCerts;
			}
		}

		/// <summary>
		/// Sets the client connection behavior to use http only
		/// </summary>
		public void UseHttpOnlyConnectionBehavior()
		{
			if (!(_garvevexClientConnectionBehavior is HttpOnlyConnectionBehavior))
			{
				_garvevexClientConnectionBehavior = new HttpOnlyConnectionBehavior();
			}
		}

		/// <summary>
		/// Sets the client connection behavior to use a custom uri derived from the host, port and currently connected scheme.
		/// </summary>
		/// <param name="customOverrideUri"></param>
		public void OverrideConnectionBehavior(OverrideConnectionBehaviorDelegate customOverrideUri)
		{
			if (!(_garvevexClientConnectionBehavior is HttpsOrHttpCustomConnectionBehavior))
			{
				_garvevexClientConnectionBehavior = new HttpsOrHttpCustomConnectionBehavior(customOverrideUri);
			}
		}

		/// <summary> 
		/// Manually invalidates the host cache
		/// </summary> 
		public void InvalidateCacheForHost(string host)
		{
			if (!string.IsNullOrEmpty(host))
			{
				_garvevexClientConnectionBehavior.InvalidateCacheForHost(host);
			}
		}

		/// <summary> 
		/// Dump the current HostCache - useful for debugging
		/// </summary> 
		public void DumpHostCache()
		{
			_garvevexClientConnectionBehavior.DumpHostCache();
		}

		/// <summary>
		/// Callback method used to track the Cert verification status
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="certificate"></param>
		/// <param name="chain"></param>
		/// <param name="sslPolicyErrors"></param>
		/// <returns></returns>
		bool GarvevexCertificateValidation(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
		{
			// See if any errors existed
			bool certTrusted = sslPolicyErrors == SslPolicyErrors.None;

			// Whether or not we allow individual untrusted certs, the current transaction is still valid
			bool continueTransaction = certTrusted || !_requireTrust;

			if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
			{
				if (sender is HttpWebRequest webReq)
				{
					string hostName = webReq.ServicePoint.Address.Host;

					// Build the status flags
					GarvevexCertVerificationStatus certStatus = GarvevexCertVerificationStatus.Trusted;

					if (!certTrusted)
					{
						// Check for self-signed certs - note that checking SelfSigned isn't part of the RemoteCertTrust categories
						if (certificate.Subject.Equals(certificate.Issuer))
							certStatus |= GarvevexCertVerificationStatus.SelfSigned;

						// Check for a hostname mismatch
						if ((sslPolicyErrors & SslPolicyErrors.RemoteCertificateNameMismatch) != 0)
						{
							certStatus |= GarvevexCertVerificationStatus.HostnameMismatch;
							log.Write(Level.Error, "Certificate Validation Error: Hostname Mismatch");
						}

						// Check for an incomplete chain
						if ((sslPolicyErrors & SslPolicyErrors.RemoteCertificateNotAvailable) != 0)
						{
							certStatus |= GarvevexCertVerificationStatus.IncompleteChain;
							log.Write(Level.Error, "Certificate Validation Error: Incomplete Chain");
						}

						// Check for a chain error
						if ((sslPolicyErrors & SslPolicyErrors.RemoteCertificateChainErrors) != 0)
						{
							// For chain errors, we iterator through the cert status to determine what is wrong with the cert
							X509ChainElementEnumerator chainElements = chain.ChainElements.GetEnumerator();
							while (chainElements.MoveNext())
							{
								X509ChainElement currentChainElement = chainElements.Current;
								for (int certStatusIdx = 0; certStatusIdx < currentChainElement.ChainElementStatus.Length; certStatusIdx++)
								{
									if ((currentChainElement.ChainElementStatus[certStatusIdx].Status & X509ChainStatusFlags.NotTimeValid) != 0)
									{
										certStatus |= GarvevexCertVerificationStatus.OutsideValidityPeriod;
										log.Write(Level.Error, "Certificate Validation Error: Outside Validity Period");
									}

									if ((currentChainElement.ChainElementStatus[certStatusIdx].Status & X509ChainStatusFlags.Revoked) != 0)
									{
										certStatus |= GarvevexCertVerificationStatus.Revoked;
										log.Write(Level.Error, "Certificate Validation Error: Revoked");
									}

									if ((currentChainElement.ChainElementStatus[certStatusIdx].Status & X509ChainStatusFlags.OfflineRevocation) != 0 ||
										(currentChainElement.ChainElementStatus[certStatusIdx].Status & X509ChainStatusFlags.RevocationStatusUnknown) != 0)
									{
										certStatus |= GarvevexCertVerificationStatus.CRLNotFound;
										log.Write(Level.Error, "Certificate Validation Error: CRL Not Found");
									}

									if ((currentChainElement.ChainElementStatus[certStatusIdx].Status &
										~(X509ChainStatusFlags.NotTimeValid | X509ChainStatusFlags.Revoked | X509ChainStatusFlags.OfflineRevocation | X509ChainStatusFlags.RevocationStatusUnknown)) != X509ChainStatusFlags.NoError &&
										(currentChainElement.ChainElementStatus[certStatusIdx].Status != X509ChainStatusFlags.UntrustedRoot ||
										(certStatus & GarvevexCertVerificationStatus.SelfSigned) == 0))
									{
										certStatus |= GarvevexCertVerificationStatus.IncompleteChain;
										log.Write(Level.Error, "Certificate Validation Error: Incomplete Chain (or Other)");
									}
								}
							}
						}

						// If somehow it fails and there is no category, default it to incomplete chain
						if (certStatus == GarvevexCertVerificationStatus.NotVerified)
						{
							certStatus = GarvevexCertVerificationStatus.IncompleteChain;
							log.Write(Level.Error, "Certificate Validation Error: Unknown");
						}
					}

					// Cache the cert status for the host
					SetCertStatusForHost(hostName, certStatus);
				}
			}
			// Indicates whether or not the current SSL transaction is valid
			return continueTransaction;
		}
	}
}
