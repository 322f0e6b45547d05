/*
 * Defines the security data types and web-service clients used around login, permissions and
 * Active Directory administration. PermissionSet turns an eleven-character access string into
 * standard or system flag masks, computes them lazily and writes itself to a BACnet stream.
 * PublishedCertificate pairs a UTC timestamp with a CRC value and can read itself back from XML.
 * Each Secure…Service class hands a generated proxy to SecureWebServiceProtocol, keeps a typed
 * reference to that same proxy, and calls AddSoapHeader before most Begin or synchronous calls.
 * The matching End calls pass the IAsyncResult straight through to the proxy.
 */
using SolreTra.Garvevex;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Web;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security
{
	/// <summary>
	/// Carries an XML Encryption EncryptedKey element together with a constant public key.
	/// </summary>
	public class KeyInfo
	{
		/// <summary>
		/// An RSA public key in the XML key format, with a base64 modulus and exponent, held as a
		/// compile-time constant.
		/// </summary>
		public const string PublicKey = "<RSAKeyValue><Modulus>o/bXEq2UCoqcRxhWYbFacMekK8414wdA2YuSCGYHsJZLppJec1xRMpfHjhou1RQBdNr7tRuIQIpe4Cypue5xic2DY5SY6nUhKjahAsEO7ADG1YNRlumoUZLKEJwTrRSkpWU8NusInFtXip8imlKwVez4c4AZtkkKK2U2oDz2nmU=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";

		[XmlIgnore]
		private EncryptedKey encryptedKey;

		/// <summary>
		/// Serialized as an EncryptedKey element in the XML Encryption namespace; because
		/// IsNullable is false, a null key leaves the element out instead of writing xsi:nil.
		/// </summary>
		[XmlElement(Namespace = "http://www.w3.org/2001/04/xmlenc#", ElementName = "EncryptedKey", IsNullable = false)]
		public EncryptedKey Key
		{
			get
			{
				return encryptedKey;
			}

			set
			{
				encryptedKey = value;
			}
		}
	}

	/// <summary>
	/// Login reply that adds a host name, a FIPS flag and an XML security token to the inherited
	/// user name and id.
	/// </summary>
	public class LoginResult : UserAuthenticationHeader
	{
		public string HostName;

		public bool FipsEnabled;

		public XmlNode securityToken;

		/// <summary>
		/// Leaves every field at its default, so FipsEnabled is false and HostName and
		/// securityToken are null.
		/// </summary>
		public LoginResult()
		{ }

		/// <summary>
		/// Unlike the parameterless constructor, this one always sets FipsEnabled to true.
		/// </summary>
		public LoginResult(string userName, int userId, XmlNode securityToken)
		{
			this.UserId = userId;
			this.UserName = userName;
			this.securityToken = securityToken;
			this.FipsEnabled = true;
		}

		/// <summary>
		/// Chains to the three-argument constructor first, so FipsEnabled is also true here, and
		/// only then stores the host name.
		/// </summary>
		public LoginResult(string userName, int userId, XmlNode securityToken, string hostName) : this(userName, userId, securityToken)
		{
			this.HostName = hostName;
		}
	}

	public static class LoginSchemeExtensions
	{
		/// <summary>
		/// Maps each scheme to a lower-case URI scheme word, for example LoginScheme.HTTPS becomes
		/// "https".
		/// </summary>
		public static string ToUriSchemeString(this LoginScheme scheme)
		{
			switch (scheme)
			{
				case LoginScheme.Automatic:
					return "auto";
				case LoginScheme.HTTP:
					return "http";
				case LoginScheme.HTTPS:
					return "https";
			}
			// Any value other than the three listed, such as an integer cast to LoginScheme,
			// yields an empty string rather than an exception.
			return string.Empty;
		}

		/// <summary>
		/// Parses case-insensitively, so the "http" and "https" strings made by ToUriSchemeString
		/// come back as HTTP and HTTPS.
		/// </summary>
		public static LoginScheme UriSchemeToLoginScheme(string scheme)
		{
			LoginScheme result = LoginScheme.Automatic;
			// The bool that TryParse returns is ignored; on failure TryParse sets result to the
			// enum's zero value, and that value is returned.
			Enum.TryParse<LoginScheme>(scheme, true, out result);
			return result;
		}
	}

	/// <summary>
	/// XML shape of the login credentials: a Credentials root in the login-service namespace with
	/// UserName, Password and SessionToken child elements.
	/// </summary>
	[XmlRoot(ElementName = "Credentials", Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", IsNullable = false)]
	public class MmdaCredentials
	{
		[XmlElement(ElementName = "UserName")]
		public string UserName;

		[XmlElement(ElementName = "Password")]
		public string Password;

		[XmlElement(ElementName = "SessionToken")]
		public string SessionToken;
	}

	[SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "SolreTra.GarvevexIII.Security.NativeMethods.CryptUnprotectData(SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&,System.Text.StringBuilder,System.IntPtr,System.IntPtr,System.IntPtr,System.Int32,SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&)", Justification = "We only support English versions of OS.")]
	[SuppressMessage("Microsoft.Portability", "CA1903:UseOnlyApiFromTargetedFramework", MessageId = "System.Runtime.InteropServices.Marshal.SizeOf(SolreTra.GarvevexIII.Security.NativeMethods+CRYPTPROTECT_PROMPTSTRUCT)", Justification = "the type CRYPTPROTECT_PROMPTSTRUCT is defined in the same class")]
	[SuppressMessage("Microsoft.Interoperability", "CA1415:DeclarePInvokesCorrectly", MessageId = "SolreTra.GarvevexIII.Security.NativeMethods.CryptUnprotectData(SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&,System.Text.StringBuilder,System.IntPtr,System.IntPtr,System.IntPtr,System.Int32,SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&)", Justification = "It is a value type and so will be copied by value")]
	[SuppressMessage("Microsoft.Interoperability", "CA1415:DeclarePInvokesCorrectly", MessageId = "SolreTra.GarvevexIII.Security.NativeMethods.CryptProtectData(SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&,System.String,System.IntPtr,System.IntPtr,System.IntPtr,System.Int32,SolreTra.GarvevexIII.Security.NativeMethods+DATA_BLOB&)", Justification = "It is a value type and so will be copied by value")]
	internal sealed class NativeMethods
	{
		// Sequential layout so it marshals as the Win32 DATA_BLOB: a byte count followed by a
		// pointer to the bytes.
		[StructLayout(LayoutKind.Sequential)]
		public struct DATA_BLOB
		{
			public int cbData;
			public IntPtr pbData;
		}

		// Declared as a class with sequential layout; its field initializers fill in a
		// ready-to-use prompt structure with no flags, no window and no prompt text.
		[StructLayout(LayoutKind.Sequential)]
		public class CRYPTPROTECT_PROMPTSTRUCT
		{
			/// <summary>
			/// The API expects the structure's own size in its first field, so this is taken from
			/// the marshalled size of the type.
			/// </summary>
			public int cbSize = Marshal.SizeOf(typeof(CRYPTPROTECT_PROMPTSTRUCT));
			public int dwPromptFlags = 0;
			public IntPtr hwndApp = IntPtr.Zero;
			public string szPrompt = null;
		}

		// Windows data-protection encrypt call; SetLastError lets a false return be explained
		// through Marshal.GetLastWin32Error.
		[DllImport("crypt32", SetLastError = true, CharSet = CharSet.Auto)]
		internal static extern bool CryptProtectData(ref DATA_BLOB dataIn, string szDataDescr, IntPtr optionalEntropy, IntPtr pvReserved, IntPtr pPromptStruct, int dwFlags, ref DATA_BLOB pDataOut);

		// Decrypt counterpart of CryptProtectData; the output blob is allocated by the API, and
		// the caller frees it with LocalFree.
		[DllImport("crypt32", SetLastError = true, CharSet = CharSet.Auto)]
		internal static extern bool CryptUnprotectData(ref DATA_BLOB dataIn, StringBuilder ppszDataDescr, IntPtr optionalEntropy, IntPtr pvReserved, IntPtr pPromptStruct, int dwFlags, ref DATA_BLOB pDataOut);

		// Frees memory that the crypt32 calls allocated, such as pbData of an output DATA_BLOB.
		[DllImport("kernel32")]
		internal static extern IntPtr LocalFree(IntPtr hMem);

		public NativeMethods()
		{ }
	}

	/// <summary>
	/// Permissions for one category, kept as a string of '0' and '1' characters, from which flag
	/// masks are derived on demand.
	/// </summary>
	[Serializable]
	public sealed class PermissionSet
	{
		private string access;

		private StandardAccessFlags standardAccessValue;

		private SystemAccessFlags systemAccessValue;

		private const int maxFixedSize = 20;

		[XmlAttribute("category")]
		public short Category = -1;

		/// <summary>
		/// True whenever the cached masks may not match Access; the mask getters recompute while it
		/// is set.
		/// </summary>
		private bool computeMasks = true;

		public PermissionSet()
		{ }

		/// <summary>
		/// Gives a default access string with every right granted, except that a non-system
		/// category starts with '0' at index 0, which withholds Create.
		/// </summary>
		public PermissionSet(short category)
		{
			this.Category = category;

			if (this.SystemCategory)
			{
				this.Access = "11111111111";
			}
			else
			{
				this.Access = "01111111111";
			}
		}

		/// <summary>
		/// Unlike the constructor, this parses the new string right away, so a short string or an
		/// unset category throws here instead of on first mask access.
		/// </summary>
		public static PermissionSet Create(short category, string access)
		{
			PermissionSet results = new PermissionSet(category);
			results.Access = access;
			results.ProcessAccessFlags();
			return results;
		}

		[XmlAttribute("access")]
		public string Access
		{
			get
			{
				return access;
			}

			set
			{
				access = value;
				// Any new string marks the masks stale; the masks are recomputed only after Access
				// is assigned or Decode runs, not when Category alone changes.
				this.computeMasks = true;
			}
		}

		[XmlIgnore]
		public bool SystemCategory
		{
			get
			{
				// Category 9999 is the one system category; it alone fills SystemAccess, and every
				// other category fills StandardAccess.
				return this.Category == 9999;
			}
		}

		[XmlIgnore]
		public StandardAccessFlags StandardAccess
		{
			get
			{
				// Lazy parse: the first read after Access changes rebuilds both masks and clears
				// computeMasks.
				if (this.computeMasks)
				{
					this.ProcessAccessFlags();
				}

				return standardAccessValue;
			}
		}

		[XmlIgnore]
		public SystemAccessFlags SystemAccess
		{
			get
			{
				if (this.computeMasks)
				{
					this.ProcessAccessFlags();
				}

				return systemAccessValue;
			}
		}

		/// <summary>
		/// Rebuilds both masks from Access; exactly one of them can end up non-zero, chosen by
		/// SystemCategory.
		/// </summary>
		private void ProcessAccessFlags()
		{
			// XOR of a value with itself clears both masks to zero before the bits are set again.
			this.standardAccessValue ^= this.standardAccessValue;
			this.systemAccessValue ^= this.systemAccessValue;

			if (Category == -1)
			{
				throw new ArgumentNullException();
			}

			if (this.SystemCategory)
			{
				// A null Access throws NullReferenceException at this length check; a string of 11
				// or more characters passes, and any characters after index 10 are ignored.
				if (access.Length < 11)
				{
					throw new ArgumentException();
				}

				// Positions 0 to 10 map in order to Create, Delete, Write, GrantAccess, Browse,
				// Monitor, Adjust, Enable, Execute, Acknowledge and SecureAttributes; only '1'
				// sets a bit, and any other character leaves it clear.
				if (access[0] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Create;
				}

				if (access[1] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Delete;
				}

				if (access[2] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Write;
				}

				if (access[3] == '1')
				{
					systemAccessValue |= SystemAccessFlags.GrantAccess;
				}

				if (access[4] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Browse;
				}

				if (access[5] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Monitor;
				}

				if (access[6] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Adjust;
				}

				if (access[7] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Enable;
				}

				if (access[8] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Execute;
				}

				if (access[9] == '1')
				{
					systemAccessValue |= SystemAccessFlags.Acknowledge;
				}

				if (access[10] == '1')
				{
					systemAccessValue |= SystemAccessFlags.SecureAttributes;
				}
			}
			else
			{
				// Same position map for the standard flags; for example "01111111111" sets every
				// standard flag except Create.
				if (access.Length < 11)
				{
					throw new ArgumentException();
				}

				if (access[0] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Create;
				}

				if (access[1] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Delete;
				}

				if (access[2] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Write;
				}

				if (access[3] == '1')
				{
					standardAccessValue |= StandardAccessFlags.GrantAccess;
				}

				if (access[4] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Browse;
				}

				if (access[5] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Monitor;
				}

				if (access[6] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Adjust;
				}

				if (access[7] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Enable;
				}

				if (access[8] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Execute;
				}

				if (access[9] == '1')
				{
					standardAccessValue |= StandardAccessFlags.Acknowledge;
				}

				if (access[10] == '1')
				{
					standardAccessValue |= StandardAccessFlags.SecureAttributes;
				}
			}
			// Cleared only after a successful parse, so a throw leaves the masks zeroed and still
			// marked stale.
			this.computeMasks = false;
		}

		public int BACnetMaxSize
		{
			get
			{
				// Adds a fixed 20 to the tagged size of the access string; the fixed part stands
				// for the category, flag and two enumerations that Encode writes after the string.
				return maxFixedSize + TaggedValue.CalculateSize(this.Access);
			}
		}

		public void Encode(BACnetWriter wrtr)
		{
			wrtr.WriteStringAP(this.Access);
			// The short category is sent as an unsigned value, so -1 goes out as 65535 and
			// Decode's cast to short turns it back into -1.
			wrtr.WriteUnsignedAP((ushort)this.Category);
			// The masks are written as they are stored, without recomputing them first; this flag
			// records whether they were stale at that moment.
			wrtr.WriteBooleanAP(this.computeMasks);
			wrtr.WriteEnumAP((UInt32)this.standardAccessValue);
			wrtr.WriteEnumAP((UInt32)this.systemAccessValue);
		}

		public void Decode(BACnetReader rdr)
		{
			// Reads fields in the order Encode wrote them; assigning Access marks the masks stale.
			this.Access = rdr.ReadStringAP();
			this.Category = (short)rdr.ReadUnsignedAP();
			this.computeMasks = true;
			// The flag and both masks are read only to move the reader past them; the masks are
			// rebuilt locally from Access on the next access.
			rdr.ReadBooleanAP();
			rdr.ReadEnumAP();
			rdr.ReadEnumAP();
		}
	}

	/// <summary>
	/// A UTC timestamp paired with a CRC value, serialized as XML with the time held as a
	/// fixed-format string.
	/// </summary>
	public class PublishedCertificate
	{
		private DateTime timeStamp;

		private int crcResult;

		/// <summary>
		/// Chains through the CRC constructor, so a new instance carries CRC 0 and the current UTC
		/// time from TimeStamp.
		/// </summary>
		public PublishedCertificate()
			: this(0)
		{ }

		public PublishedCertificate(int crcResult)
			: this(TimeStamp.DateTimeUtcNow, crcResult)
		{ }

		public PublishedCertificate(DateTime timeStamp, int crcResult)
		{
			this.timeStamp = timeStamp;
			this.crcResult = crcResult;
		}

		[XmlElement("UtcTimeStamp")]
		public string FormattedTimeStamp
		{
			// Formats to whole seconds with a literal Z, so 12:34:56.789 is written as
			// "…T12:34:56Z" and the milliseconds are lost on a round trip.
			get { return this.timeStamp.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'", DateTimeFormatInfo.InvariantInfo); }

			// The Z is a quoted literal, so no time-zone conversion is done; a string in any other
			// layout makes ParseExact throw FormatException.
			set { this.timeStamp = DateTime.ParseExact(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'", DateTimeFormatInfo.InvariantInfo); }
		}

		[XmlIgnore]
		public DateTime UtcTimeStamp
		{
			get { return this.timeStamp; }

			set { this.timeStamp = value; }
		}

		public int CrcResult
		{
			get { return this.crcResult; }

			set { this.crcResult = value; }
		}

		/// <summary>
		/// Reads a PublishedCertificate element and fills in whichever UtcTimeStamp and CrcResult
		/// children it finds; any that are missing stay at DateTime.MinValue and 0.
		/// </summary>
		public static PublishedCertificate Parse(string xmlRepresentation)
		{
			PublishedCertificate result = null;
			// Whitespace nodes are dropped so that the Read loop lands directly on the element
			// nodes.
			XmlTextReader reader = new SafeXmlTextReader(new StringReader(xmlRepresentation));
			reader.WhitespaceHandling = WhitespaceHandling.None;

			try
			{
				if (!reader.IsStartElement("PublishedCertificate"))
				{
					throw new XmlException("The root element is expected to be <PublishedCertificate>");
				}

				// The result is created only once the root check passes, so a wrong root never
				// produces a partial object.
				result = new PublishedCertificate(DateTime.MinValue, 0);

				while (reader.Read())
				{
					if (reader.IsStartElement())
					{
						// ReadInnerXml returns the element's content and leaves the reader on the
						// next node, so when CrcResult follows directly it is matched by the
						// second check in this same pass.
						if (reader.LocalName == "UtcTimeStamp")
						{
							result.FormattedTimeStamp = reader.ReadInnerXml();
						}

						if (reader.LocalName == "CrcResult")
						{
							// int.Parse throws FormatException on non-numeric content; that
							// exception is not an XmlException, so it escapes the catch below
							// unwrapped.
							result.CrcResult = int.Parse(reader.ReadInnerXml());
						}
					}
				}
			}
			catch (XmlException e)
			{
				// Only XML errors are wrapped, and the original is kept as the inner exception.
				throw new XmlException("This is not valid PublishedCertificate XML.", e);
			}

			return result;
		}
	}

	/// <summary>
	/// Client for account synchronization that sends encrypted XML through the base protocol's
	/// proxy.
	/// </summary>
	public sealed class SecureAccountSyncService : SecureWebServiceProtocol
	{
		private readonly WebReferences.AccountSyncService account;

		public SecureAccountSyncService()
			: base(new WebReferences.AccountSyncService())
		{
			// The base holds the proxy as proxyClass; this typed reference points to that same
			// object so its service-specific methods can be called.
			this.account = (WebReferences.AccountSyncService)this.proxyClass;
		}

		public bool SynchronizeAccount(XmlNode encryptedData)
		{
			// Attaches the base protocol's SOAP header before the synchronous call goes out.
			this.AddSoapHeader();
			return this.account.SynchronizeAccount(encryptedData);
		}
	}

	/// <summary>
	/// Async client for reading and saving Active Directory service accounts.
	/// </summary>
	public sealed class SecureAdAccountsService : SecureWebServiceProtocol, IAsyncAdAccountsService
	{
		private readonly WebReferences.AdAccountsService adAccountsService;

		/// <summary>
		/// Reads and writes the proxy's annotation header directly, so a value set here is sent
		/// with the next call.
		/// </summary>
		public Annotation AnnotationHeader
		{
			get { return ((WebReferences.AdAccountsService)this.proxyClass).AnnotationHeader; }
			set { ((WebReferences.AdAccountsService)this.proxyClass).AnnotationHeader = value; }
		}

		public Signature Signature
		{
			get { return ((WebReferences.AdAccountsService)this.proxyClass).SignatureHeader; }
			set { ((WebReferences.AdAccountsService)this.proxyClass).SignatureHeader = value; }
		}

		/// <summary>
		/// Uses an empty host name and the SiteDirector port from UrlSettings, with IsSctUrl false.
		/// </summary>
		public SecureAdAccountsService()
			: this(string.Empty, UrlSettings.Instance.SiteDirectorPort) {
		}

		/// <summary>
		/// Sets Hostname, Port and IsSctUrl on the base after it has taken the new proxy, then
		/// keeps a typed reference to that proxy.
		/// </summary>
		public SecureAdAccountsService(string targetHost, int targetPort, bool isSctUrl)
			: base(new WebReferences.AdAccountsService()) {
			this.Hostname = targetHost;
			this.Port = targetPort;
			this.IsSctUrl = isSctUrl;
			this.adAccountsService = (WebReferences.AdAccountsService)this.proxyClass;
		}

		public SecureAdAccountsService(string targetHost, int targetPort)
			: this(targetHost, targetPort, false)
		{ }

		/// <summary>
		/// Every Begin method in this class adds the SOAP header before starting the call; the End
		/// methods only complete it.
		/// </summary>
		public IAsyncResult BeginGetActiveDirectoryServiceAccountsOverSecureConnection(AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adAccountsService.BeginGetActiveDirectoryServiceAccountsOverSecureConnection(callback, asyncState);
		}

		public XmlNode EndGetActiveDirectoryServiceAccountsOverSecureConnection(IAsyncResult asyncResult)
		{
			return this.adAccountsService.EndGetActiveDirectoryServiceAccountsOverSecureConnection(asyncResult);
		}

		public IAsyncResult BeginSaveActiveDirectoryServiceAccountsOverSecureConnection(XmlNode serviceAccountDetails, AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adAccountsService.BeginSaveActiveDirectoryServiceAccountsOverSecureConnection(serviceAccountDetails, callback, asyncState);
		}

		public bool EndSaveActiveDirectoryServiceAccountsOverSecureConnection(IAsyncResult asyncResult)
		{
			return this.adAccountsService.EndSaveActiveDirectoryServiceAccountsOverSecureConnection(asyncResult);
		}
	}

	/// <summary>
	/// Async client for Active Directory administration: security records, user details, roles,
	/// configuration and user synchronization.
	/// </summary>
	public sealed class SecureAdAdminService : SecureWebServiceProtocol, IAsyncAdAdministrationService
	{
		private readonly WebReferences.AdAdministrationService adAdmin;

		public Annotation AnnotationHeader
		{
			get { return ((WebReferences.AdAdministrationService)this.proxyClass).AnnotationHeader; }

			set { ((WebReferences.AdAdministrationService)this.proxyClass).AnnotationHeader = value; }
		}

		public Signature Signature
		{
			get { return ((WebReferences.AdAdministrationService)this.proxyClass).SignatureHeader; }

			set { ((WebReferences.AdAdministrationService)this.proxyClass).SignatureHeader = value; }
		}

		public SecureAdAdminService() : this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
		{ }

		/// <summary>
		/// Same setup order as the other clients: the proxy goes to the base, then the target
		/// settings, then the typed reference.
		/// </summary>
		public SecureAdAdminService(string targetHost, int targetPort, bool isSctUrl)
			: base(new WebReferences.AdAdministrationService())
		{
			this.Hostname = targetHost;
			this.Port = targetPort;
			this.IsSctUrl = isSctUrl;
			this.adAdmin = (WebReferences.AdAdministrationService)this.proxyClass;
		}

		public SecureAdAdminService(string targetHost, int targetPort)
			: this(targetHost, targetPort, false)
		{ }

#pragma warning disable 1591

		/// <summary>
		/// Each Begin…/End… pair forwards to the proxy's method of the same name; the End call must
		/// be given the IAsyncResult that the matching Begin returned.
		/// </summary>
		public IAsyncResult BeginGetADSecurityRecord(int id, string type, int recordType, bool includeActionMap, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginGetADSecurityRecord(id, type, recordType, includeActionMap, callback, asyncState); }

		public XmlNode EndGetADSecurityRecord(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetADSecurityRecord(asyncResult); }

		public IAsyncResult BeginGetADUserDetail(int id, string optionlist, bool sumproperties, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginGetADUserDetail(id, optionlist, sumproperties, callback, asyncState); }

		public XmlNode EndGetADUserDetail(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetADUserDetail(asyncResult); }

		public IAsyncResult BeginGetAdUsers(AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginGetAdUsers(callback, asyncState); }

		public ADUsers EndGetAdUsers(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetAdUsers(asyncResult); }

		/// <summary>
		/// This Begin call goes to the proxy without calling AddSoapHeader first.
		/// </summary>
		public IAsyncResult BeginGetActiveDirectoryFeatureDetail(AsyncCallback callback, object asyncState)
		{ return this.adAdmin.BeginGetActiveDirectoryFeatureDetail(callback, asyncState); }

		public XmlNode EndGetActiveDirectoryFeatureDetail(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetActiveDirectoryFeatureDetail(asyncResult); }

		public IAsyncResult BeginSaveActiveDirectoryConfiguration(XmlNode configurationDetail, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginSaveActiveDirectoryConfiguration(configurationDetail, callback, asyncState); }

		public string EndSaveActiveDirectoryConfiguration(IAsyncResult asyncResult)
		{ return this.adAdmin.EndSaveActiveDirectoryConfiguration(asyncResult); }

		public IAsyncResult BeginSynchronizeActiveDirectoryUser(int userId, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginSynchronizeActiveDirectoryUser(userId, callback, asyncState); }

		public XmlNode EndSynchronizeActiveDirectoryUser(IAsyncResult asyncResult)
		{ return this.adAdmin.EndSynchronizeActiveDirectoryUser(asyncResult); }

		public IAsyncResult BeginAddActiveDirectoryUsers(XmlNode users, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginAddActiveDirectoryUsers(users, callback, asyncState); }

		public XmlNode EndAddActiveDirectoryUsers(IAsyncResult asyncResult)
		{ return this.adAdmin.EndAddActiveDirectoryUsers(asyncResult); }

		public IAsyncResult BeginSaveActiveDirectoryUserDetail(int userId, XmlNode userDetail, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginSaveActiveDirectoryUserDetail(userId, userDetail, callback, asyncState); }

		public int EndSaveActiveDirectoryUserDetail(IAsyncResult asyncResult)
		{ return this.adAdmin.EndSaveActiveDirectoryUserDetail(asyncResult); }

		public IAsyncResult BeginSaveActiveDirectoryUsersInRole(XmlNode roleDetails, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginSaveActiveDirectoryUsersInRole(roleDetails, callback, asyncState); }

		public int EndSaveActiveDirectoryUsersInRole(IAsyncResult asyncResult)
		{ return this.adAdmin.EndSaveActiveDirectoryUsersInRole(asyncResult); }

		public IAsyncResult BeginDeleteActiveDirectoryUser(int userId, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginDeleteActiveDirectoryUser(userId, callback, asyncState); }

		public void EndDeleteActiveDirectoryUser(IAsyncResult asyncResult)
		{ this.adAdmin.EndDeleteActiveDirectoryUser(asyncResult); }

		public IAsyncResult BeginSaveActiveDirectorySecurityRecord(int ownerId, string ownerType, XmlNode securityRecord, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginSaveActiveDirectorySecurityRecord(ownerId, ownerType, securityRecord, callback, asyncState); }

		public bool EndSaveActiveDirectorySecurityRecord(IAsyncResult asyncResult)
		{ return this.adAdmin.EndSaveActiveDirectorySecurityRecord(asyncResult); }

		public IAsyncResult BeginGetActiveDirectoryUsersInRole(int roleId, AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginGetActiveDirectoryUsersInRole(roleId, callback, asyncState); }

		public XmlNode EndGetActiveDirectoryUsersInRole(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetActiveDirectoryUsersInRole(asyncResult); }

		public IAsyncResult BeginGetActiveDirectoryConfiguration(AsyncCallback callback, object asyncState)
		{ this.AddSoapHeader(); return this.adAdmin.BeginGetActiveDirectoryConfiguration(callback, asyncState); }

		public XmlNode EndGetActiveDirectoryConfiguration(IAsyncResult asyncResult)
		{ return this.adAdmin.EndGetActiveDirectoryConfiguration(asyncResult); }
	}

	/// <summary>
	/// Client that lists Active Directory domains, offering both async and synchronous calls.
	/// </summary>
	public sealed class SecureAdDomainsService : SecureWebServiceProtocol, IAsyncAdDomainsService
	{
		private readonly WebReferences.AdDomainsServiceProxy adDomainsService;

		public SecureAdDomainsService()
			: this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
		{ }

		public SecureAdDomainsService(string targetHost, int targetPort, bool isSctUrl)
			: base(new WebReferences.AdDomainsServiceProxy())
		{
			this.Hostname = targetHost;
			this.Port = targetPort;
			this.IsSctUrl = isSctUrl;
			this.adDomainsService = (WebReferences.AdDomainsServiceProxy)this.proxyClass;
		}

		public SecureAdDomainsService(string targetHost, int targetPort)
			: this(targetHost, targetPort, false)
		{ }

		public IAsyncResult BeginGetDomains(AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adDomainsService.BeginGetDomains(callback, asyncState);
		}

		public string[] EndGetDomains(IAsyncResult asyncResult)
		{
			return this.adDomainsService.EndGetDomains(asyncResult);
		}

		/// <summary>
		/// Synchronous form; it adds the SOAP header just as BeginGetDomains does.
		/// </summary>
		public string[] GetDomains()
		{
			this.AddSoapHeader();
			return this.adDomainsService.GetDomains();
		}
	}

	/// <summary>
	/// Client for the Active Directory feature status, returned either as raw XML or as a typed
	/// response.
	/// </summary>
	public sealed class SecureAdFeatureStatusService : SecureWebServiceProtocol, IAsyncAdFeatureStatusService
	{
		private readonly WebReferences.AdFeatureStatusProxy adFeatureStatusService;

		public SecureAdFeatureStatusService()
			: this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
		{ }

		public SecureAdFeatureStatusService(string targetHost, int targetPort, bool isSctUrl)
			: base(new WebReferences.AdFeatureStatusProxy())
		{
			this.Hostname = targetHost;
			this.Port = targetPort;
			this.IsSctUrl = isSctUrl;
			this.adFeatureStatusService = (WebReferences.AdFeatureStatusProxy)this.proxyClass;
		}

		public SecureAdFeatureStatusService(string targetHost, int targetPort)
			: this(targetHost, targetPort, false)
		{ }

		public IAsyncResult BeginGetFeatureStatus(AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adFeatureStatusService.BeginGetFeatureStatus(callback, asyncState);
		}

		public XmlNode EndGetFeatureStatus(IAsyncResult asyncResult)
		{
			return this.adFeatureStatusService.EndGetFeatureStatus(asyncResult);
		}

		/// <summary>
		/// Starts the same remote call as BeginGetFeatureStatus; only the matching End method
		/// differs.
		/// </summary>
		public IAsyncResult BeginGetFeatureStatusDeserialized(AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adFeatureStatusService.BeginGetFeatureStatus(callback, asyncState);
		}

		public Garvevex.CoreXmlDatatypes.GetActiveDirectoryFeatureStatusResponse EndGetFeatureStatusDeserialized(IAsyncResult asyncResult)
		{
			// Takes the raw XmlNode result, converts it to its outer XML string, and deserializes
			// that into the typed response.
			return XmlCereal.Deserialize<Garvevex.CoreXmlDatatypes.GetActiveDirectoryFeatureStatusResponse>(this.adFeatureStatusService.EndGetFeatureStatus(asyncResult).OuterXml);
		}
	}

	/// <summary>
	/// Async client for Active Directory login and logout.
	/// </summary>
	public sealed class SecureAdLoginService : SecureWebServiceProtocol, IAsyncAdLoginService
	{
		private readonly WebReferences.AdLoginService adLoginService;

		public SecureAdLoginService()
			: this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
		{ }

		/// <summary>
		/// The client IP address is set on the proxy through the base's proxyClass before the typed
		/// reference is taken; the shorter constructors pass an empty string.
		/// </summary>
		public SecureAdLoginService(string targetHost, int targetPort, bool isSctUrl, string clientIPAddress)
			: base(new WebReferences.AdLoginService())
		{
			this.Hostname = targetHost;
			this.Port = targetPort;
			IsSctUrl = isSctUrl;
			proxyClass.ClientIPAddress = clientIPAddress;
			this.adLoginService = (WebReferences.AdLoginService)this.proxyClass;
		}

		public SecureAdLoginService(string targetHost, int targetPort, bool isSctUrl) : this(targetHost, targetPort, isSctUrl, "")
		{ }

		public SecureAdLoginService(string targetHost, int targetPort)
			: this(targetHost, targetPort, false)
		{ }

		/// <summary>
		/// No SOAP header is added before the login call; the XML payload is passed through to the
		/// proxy unchanged.
		/// </summary>
		public IAsyncResult BeginLoginADUserOverSecureConnection(XmlNode data, AsyncCallback callback, object asyncState)
		{
			return this.adLoginService.BeginLoginADUserOverSecureConnection(data, callback, asyncState);
		}

		public LoginResult EndLoginADUser(IAsyncResult asyncResult)
		{
			return this.adLoginService.EndLoginADUser(asyncResult);
		}

		public LoginResult EndLoginADUserOverSecureConnection(IAsyncResult asyncResult)
		{
			return this.adLoginService.EndLoginADUserOverSecureConnection(asyncResult);
		}

		/// <summary>
		/// Logout adds the SOAP header before starting the call, as most other Begin methods here
		/// do.
		/// </summary>
		public IAsyncResult BeginLogoutADUser(AsyncCallback callback, object asyncState)
		{
			this.AddSoapHeader();
			return this.adLoginService.BeginLogoutADUser(callback, asyncState);
		}

		public void EndLogoutADUser(IAsyncResult asyncResult)
		{
			this.adLoginService.EndLogoutADUser(asyncResult);
		}
	}

#pragma warning restore 1591
}
