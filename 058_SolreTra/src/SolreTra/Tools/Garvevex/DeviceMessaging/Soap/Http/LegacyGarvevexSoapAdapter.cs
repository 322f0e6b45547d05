/*
 * Logs in to a login service by first fetching its RSA public key, then hashing the password,
 * RC2-encrypting the credentials and wrapping the RC2 key under that RSA key before handing the
 * payload to the base login. Each request whose headers come from GetSoapHeaderExtensions gets an
 * FFI header: the shared secret, a UTC timestamp and a byte-sum checksum of the body, encrypted
 * with the same RC2 key but without RSA wrapping. That single key, made in the constructor, is
 * shared by both paths and disposed with the adapter.
 */
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using Garvevex.Components.Soap;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Containers;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
{
	/// <summary>
	/// This adapter exists to resemble the old soap code that Garvevex bundled as part of their WOS library.
	/// This adapter will use FFI as an encrypted password to the login service, everything afterwards will behave
	/// as if the newer Garvevex.Components.Soap adapter was being used.
	/// 
	/// Garvevex 2.x's non-https EnterpriseSecurityManager can handle newer soap requests over standard http.
	/// </summary>
	public class LegacyGarvevexSoapAdapter : GarvevexSoapAdapter
	{
		#region Variables / Properties
		/// <summary>
		/// One key per adapter instance serves both credentials and FFI headers; only the IV
		/// differs per message.
		/// </summary>
		internal RC2 KeyHolder { get; private set; }

		/// <summary>
		/// Serializes use of KeyHolder, because EncryptToXml calls GenerateIV on the shared
		/// instance and later reads IV back, so overlapping calls could embed another call's IV.
		/// </summary>
		private object KeyLock = new object();
		#endregion

		#region Constructor
		public LegacyGarvevexSoapAdapter(ILogger logger, ISoapClient client) : base(logger, client)
		{
			KeyHolder = RC2.Create(); //in the pre2014 soap guide, they make it sound like this has to be unique between runtimes, it largely does no such thing but its a nice idea along the lines of IV for a stream cipher
			// The size is set before GenerateKey so the generated key is 16 bytes.
			KeyHolder.KeySize = 128;
			KeyHolder.GenerateKey();
		}

		public async Task<XElement> GetPublicKey(Uri baseWebServiceAddress, CancellationToken cancellationToken)
		{
			if (baseWebServiceAddress == null)
			{
				throw new ArgumentNullException(nameof(baseWebServiceAddress));
			}

			SoapEnvelope request = SoapEnvelope.Create(new SoapHeader(new List<XElement>()), new SoapBody(new XElement(GarvevexWebServices.LoginNamespace + "GetPublicKey")));

			// The base address must end in a slash, as CreateHttpWebServicePrefix makes it, or the
			// last path segment would be replaced instead of appended to.
			Uri loginService = new Uri(baseWebServiceAddress, "Security/LoginService.asmx");
			var response = await Send(loginService, request, new RequestHeader[]
			{
				new RequestHeader("SOAPAction", @"http://solretra.com/GarvevexIII/WebServices/Security/LoginService/GetPublicKey")
				}, cancellationToken, LogLevel.Debug, LogLevel.Debug).ConfigureAwait(false);

			// Each missing level throws a SoapException naming that level; RSAKeyValue is matched
			// with no namespace, and the element is later serialized for
			// RSACryptoServiceProvider.FromXmlString.
			return (((response.Root
				.Element(GarvevexWebServices.SoapEnvelopeNamespace + "Body")
				?? throw new SoapException("The SOAP envelope did not contain the expected body"))
				.Element(GarvevexWebServices.LoginNamespace + "GetPublicKeyResponse")
				?? throw new SoapException("The SOAP envelope did not contain the expected response"))
				.Element(GarvevexWebServices.LoginNamespace + "GetPublicKeyResult")
				?? throw new SoapException("The SOAP envelope did not contain the expected result"))
				.Element("RSAKeyValue")
				?? throw new SoapException("The SOAP envelope did not contain the expected RSAKeyValue data");
		}
		#endregion

		#region Methods
		protected override IEnumerable<XElement> GetSoapHeaderExtensions(XElement body)
		{
			// The checksum covers the body serialized without formatting; for example a body text
			// "AB" gives 65 + 66 = 131.
			long crc = LegacyGarvevexSecurityUtils.CustomCrc(body.ToString(SaveOptions.DisableFormatting));
			string ffi = LegacyGarvevexSecurityUtils.CalculateFfiString(DateTime.UtcNow, crc);

			XElement intraComputer;

			lock (KeyLock)
			{
				// Passing no public key leaves KeyInfo out, so only the RC2-encrypted FFI string
				// and its IV are sent.
				intraComputer = LegacyGarvevexSecurityUtils.EncryptToXml(Encoding.UTF8.GetBytes(ffi), KeyHolder, "IntraComputer", null);
			}

			// Rewraps the EncryptedData children under EncryptedFFI, keeping the ID attribute; the
			// ed prefix declared on FFI maps to the xmlenc namespace of those children.
			XElement envelope = new XElement("EncryptedFFI",
				intraComputer.Attribute("ID"),
				intraComputer.Elements()
				);
			
			XElement ffiHeader = new XElement("FFI",
				new XAttribute(XNamespace.Xmlns + "ed", intraComputer.Name.NamespaceName),
				envelope
				);

			yield return ffiHeader;
		}

		public override async Task<AutoLogoutSoapContext> Login(Uri baseWebServiceAddress, string userName, string password,
			CancellationToken cancellationToken, LogLevel request = LogLevel.Debug, LogLevel response = LogLevel.Debug)
		{
			XElement publicKey = await GetPublicKey(baseWebServiceAddress, cancellationToken);
			string loginServicePublicKey = publicKey.ToString(SaveOptions.DisableFormatting);

			byte[] credentials = LegacyGarvevexSecurityUtils.CreateHashedCredentials(userName, password);

			XElement encryptedCredentials;

			lock (KeyLock)
			{
				// With the public key, the RC2 key is RSA-encrypted with PKCS#1 padding and
				// attached as KeyInfo so the server can recover it.
				encryptedCredentials = LegacyGarvevexSecurityUtils.EncryptToXml(credentials, KeyHolder, "IntraSite", loginServicePublicKey);
			}

			XElement credentialsPayload = new XElement(GarvevexWebServices.LoginNamespace + "Login",
				new XElement(GarvevexWebServices.LoginNamespace + "encryptedData", encryptedCredentials)
				);
			
			return await base.Login(baseWebServiceAddress, credentialsPayload, "Login", cancellationToken, request, response).ConfigureAwait(false);
		}

		public static Uri CreateHttpWebServicePrefix(string hostName)
		{
			return CreateHttpWebServicePrefix(hostName, 80);
		}

		public static Uri CreateHttpWebServicePrefix(string hostName, ushort port)
		{
			if (hostName == null)
			{
				throw new ArgumentNullException(nameof(hostName));
			}

			// Any colon is rejected, which also rules out IPv6 literals.
			if (hostName.Contains(":"))
			{
				throw new ArgumentException("Specify port as a parameter, not as part of the hostName string", nameof(hostName));
			}

			if (Uri.CheckHostName(hostName) == UriHostNameType.Unknown)
			{
				throw new ArgumentException($"Invalid host name", nameof(hostName));
			}

			if (port != 80)
			{
				return new Uri($"http://{hostName}:{port}/GarvevexIII/WS/");
			}

			return new Uri("http://" + hostName + "/GarvevexIII/WS/");
		}

		protected override void PostHandlers(Bus bus)
		{
			bus.RegisterAssembly(typeof(GarvevexSoapAdapter).Assembly);
			base.PostHandlers(bus);
		}

		protected override void Dispose(bool disposeManaged)
		{
			// Releases the RC2 key.
			KeyHolder.Dispose();
		}
		#endregion
	}
}
