using System;
using System.Configuration;
using System.Collections.Specialized;
using System.Reflection;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Globalization;
using System.Net;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.Garvevex
{
	/// <summary>General helper methods.</summary>
	public static class Utility
    {
		// TraceSwitches
        private static readonly TraceSwitch _switch = new TraceSwitch("General", null);

		#region Reflection

		/// <summary>
		/// Finds the first type in the assembly that implements the specified interface.
		/// </summary>
		/// <param name="matchingInterface">Type of the interface to match.</param>
		/// <param name="assembly">The assembly to search.</param>
		/// <returns>The found type.</returns>
		public static Type FindTypeInAssembly (Type matchingInterface, Assembly assembly)
		{
			Type[] types = assembly.GetTypes ();
			// Returns the first match in GetTypes order, so with several implementers the choice
			// depends on assembly metadata order.
			foreach (Type currentType in types)
			{
				if (TypeInheritsInterface(currentType, matchingInterface))
					return currentType;
			}

			Trace (_switch, TraceLevel.Warning,  string.Format ("No type found matching interface {0} in assembly {1}", matchingInterface, assembly), "Utility", "LocateMatchingTypeInAssembly");
			
			// Callers never get null: when no type matches, they get an ArgumentException carrying
			// the interface name.
			throw new ArgumentException (matchingInterface.ToString ());
		}

		/// <summary>
		/// Determines whether the type implements the specified interface, compared by name.
		/// </summary>
		/// <param name="typeToSearch">Type being inspected.</param>
		/// <param name="matchingInterface">Type of the interface required.</param>
		/// <returns>True if the interface is implemented.</returns>
		public static bool TypeInheritsInterface(Type typeToSearch, Type matchingInterface)
		{
			// Interrogate the subject type.
			Type[] interfaces = typeToSearch.GetInterfaces();
			foreach (Type inter in interfaces)
			{
				// Compared by full name rather than by type identity, so a same-named interface
				// loaded from another assembly or load context still matches.
				if(inter.ToString() == matchingInterface.ToString())
				{
					Trace (_switch, TraceLevel.Verbose, String.Format ("Type {0} has interface {1}", typeToSearch, inter), "Utility", "TypeInheritsInterface");
					return(true);
				}
			}

			return(false);
		}

		/// <summary>
		/// Using reflection, invoke the Instance static property of the type.
		/// </summary>
		/// <param name="type">The type.</param>
		/// <returns>The object returned by the Instance property.</returns>
		public static object InvokeInstanceProperty(Type type)
		{
			Trace (_switch, TraceLevel.Verbose, String.Format ("Invoking Instance property of type {0}...", type), "Utility", "InvokeInstanceProperty");
			// Needs a public static property named Instance, otherwise InvokeMember throws
			// MissingMethodException.
			return type.InvokeMember("Instance", BindingFlags.Static | BindingFlags.Public | BindingFlags.GetProperty, 
									null, null, null);
		}

		#endregion Reflection

		#region FormatMACAddress

		/// <summary>
		/// Format a device MAC address as an alphabetically uppercase, hex (with colons), MAC address.
		/// </summary>
		/// <param name="macAddress">MAC address with colon separators.</param>
		/// <returns>The MAC address in the aforementioned format.</returns>
		public static string FormatMACAddress (string macAddress)
		{
			// The capacity of 17 is six two-digit hex octets plus five colons, and the same figure
			// is the length limit checked below.
			StringBuilder newMac = new StringBuilder (17);

			// No point continuing this test if too long without adding 
			//  format characters.
			if (macAddress.Length > 17)
			{
				throw new System.FormatException();
			}

			// Also confirm hex, split string into chunks
			string[] chunks = macAddress.Split(new Char [] {':'});
			// Exactly six octets are required. An empty input or a trailing colon either gives the
			// wrong count or produces an empty chunk, which fails to parse below.
			if (chunks.Length != 6)
			{
				throw new System.FormatException();
			}

			// Validate each chunk is a byte and each chunk is base 16 text
			foreach (string chunk in chunks)
			{
				// One-digit octets are accepted and zero-padded by the x2 format, so "d" becomes
				// "0D".
				if (chunk.Length > 2)
				{
					throw new System.FormatException();
				}

				// Convert the hex text to byte
				try
				{
					// Any parse failure, including an empty chunk, is rethrown as a plain
					// FormatException.
					byte value = byte.Parse	(chunk, NumberStyles.HexNumber);	

					newMac.AppendFormat ("{0:x2}", value);
	
					// On all but last byte, add the separator
					if (newMac.Length < 17)
					{
						// After the sixth octet the builder already holds 17 characters, so no
						// trailing colon is added.
						newMac.Append (":");
					}
				}
				catch (Exception)
				{
					// Confirm hex characters
					throw new System.FormatException();
				}
			}

			// Example: "0:1b:2C:d:e:F0" becomes "00:1B:2C:0D:0E:F0".
			return newMac.ToString().ToUpper();
		}

		#endregion FormatMACAddress

		#region FormatIPAddress

		/// <summary>
		/// Format a device IP address as a dotted decimal string.
		/// </summary>
		/// <param name="ipAddress">IP address as four decimal octets separated by ".".</param>
		/// <returns>The normalized IP address string.</returns>
		public static string FormatIPAddress(string ipAddress)
		{
			// Never modifies input, works on a copy.
            string newIPAddress = string.Copy (ipAddress);
			IPAddress resultIPAddress;
			try
			{
				string[] chunks = newIPAddress.Split(new Char [] {'.'});

				for (int i = 0; i < 4; i++)
				{
					// Convert each string to a number.
					chunks[i] = int.Parse (chunks[i]).ToString ();
				}
				newIPAddress = string.Join (".", chunks);
				resultIPAddress = IPAddress.Parse (newIPAddress);
			}
			catch
			{
				// Too few parts, non-numeric parts or an octet over 255 all surface as a
				// FormatException with no inner exception.
				throw new FormatException ();
			}

			return resultIPAddress.ToString ();
		}

		#endregion FormatIPAddress

		#region Trace
		/// <summary>
		/// Redirects to System.Diagnostics.Trace.WriteLine when the level is enabled by the switch.
		/// </summary>
		/// <param name="traceSwitch">System.Diagnostics.TraceSwitch object</param>
		/// <param name="traceLevel">TraceLevel</param>
		/// <param name="message">The message to trace.</param>
		/// <param name="className">name of the class</param>
		/// <param name="methodName">name of the method</param>
		public static void Trace (TraceSwitch traceSwitch, TraceLevel traceLevel, string message, string className, string methodName)
		{
			// Lower TraceLevel values are more severe, so a message passes when its level is at or
			// below the switch level.
			if(traceLevel <= traceSwitch.Level) 
			{
				string formattedMessage = String.Format ("{0}.{1} - {2}", className, methodName, message);
				string category = traceLevel.ToString ();
				TraceRaw (formattedMessage, category);
			}
		}
		
		/// <summary>
		/// Redirects to System.Diagnostics.Trace.WriteLine for an exception with call stack info.
		/// </summary>
		/// <param name="traceSwitch">System.Diagnostics.TraceSwitch object</param>
		/// <param name="traceLevel">TraceLevel</param>
		/// <param name="e">The exception to print</param>
		/// <param name="className">name of the class</param>
		/// <param name="methodName">name of the method</param>
		public static void Trace(TraceSwitch traceSwitch, TraceLevel traceLevel, Exception e, string className, string methodName)
		{
			if(traceLevel <= traceSwitch.Level)
			{
				// This header carries only the exception type. The full text and any inner
				// exception follow as separate entries under the same category.
				string formattedMessage = String.Format("{0}.{1} - {2}", className, methodName, e.GetType());
				string category = traceLevel.ToString();
				TraceRaw(formattedMessage, category);
				TraceRaw(e.ToString(), category);
				if(e.InnerException != null)
				{
					TraceRaw("InnerException:\n" + e.InnerException.ToString(), category);
				}
			}
		}


		/// <summary>Writes the message with the specified category to the appropriate Trace sink.</summary>
		/// <param name="message">message to print.</param>
		/// <param name="category">category for message.</param>
		public static void TraceRaw(string message, string category)
		{
			// The category is the level name, such as "Warning", as the trace listeners see it.
			System.Diagnostics.Trace.WriteLine(message, category);
		}
		#endregion Trace

		#region Serialization

		/// <summary>Deserializes the xml into a .net object, xmlData must be a single element.
		/// It will error if the string does not contain a single element.</summary>
		/// <param name="xml">xml string containing a single element.</param>
		/// <param name="type">object type.</param>
		/// <returns></returns>
		public static object Deserialize(string xml,Type type)
		{
			NameTable nameTable = new NameTable();
			XmlNamespaceManager nsmgr = new XmlNamespaceManager(nameTable);
			XmlParserContext xmlContext = new XmlParserContext(nameTable, nsmgr,
				"en", XmlSpace.Default);

			// Element fragment mode: the string must hold a single element and no XML declaration.
			// The context sets xml:lang to "en".
			using(XmlTextReader xmlReader = new XmlTextReader (xml, XmlNodeType.Element, xmlContext))
			{
				// With DtdProcessing set to Prohibit, any DOCTYPE makes reading throw an
				// XmlException.
				xmlReader.DtdProcessing = DtdProcessing.Prohibit;
				return Deserialize(xmlReader, type);
			}
		}

		public static object Deserialize (XmlReader xmlReader, Type type) 
		{
			// XmlSerializer built from a Type alone reuses its generated serialization assembly
			// across calls.
			XmlSerializer serializer = new XmlSerializer(type);
			return serializer.Deserialize (xmlReader);
		}

		/// <summary>Serializes the specified object to an XmlNode.</summary>
		/// <returns>An XmlNode</returns>
		public static XmlNode SerializeToXmlNode(object obj, Type type)
		{
			XmlDocument doc = new XmlDocument();
			// The object is round-tripped through text, so the returned element belongs to a new
			// XmlDocument of its own.
			doc.LoadXml(Utility.SerializeToString(obj, type));
			return doc.DocumentElement;
		}

		/// <summary>Serializes the object to a string.</summary>
		/// <param name="obj">the object to serialize.</param>
		/// <param name="type">The type of the object.</param>
		/// <returns>A string containing the xml</returns>
		public static string SerializeToString(object obj, Type type)
		{
			using (StringWriter writer = new StringWriter ())
			{
				using (XmlTextWriter xmlWriter = new XmlTextWriter (writer))
				{
				    Serialize (obj, type, xmlWriter);
				}
				writer.Flush();
				// StringWriter.ToString stays valid even after the disposed XmlTextWriter has
				// closed the StringWriter.
				return writer.ToString ();
			}
		}

		/// <summary>Serializes to an XmlWriter the object.</summary>
		/// <param name="obj">the object to serialize.</param>
		/// <param name="type">The type of the object.</param>
		/// <param name="xmlWriter">The writer to serialize to.</param>
		public static void Serialize(object obj, Type type, XmlWriter xmlWriter)
		{
			XmlSerializer serializer = new XmlSerializer(type);
			// Moves the writer out of its Start state so the serializer writes no XML declaration
			// and the output is a bare element.
			xmlWriter.WriteRaw ("");
			serializer.Serialize(xmlWriter, obj);
			// Flushes so all text reaches the underlying writer before the caller reads it.
			xmlWriter.Flush();
		} 

		/// <summary>Serializes the object to a string.</summary>
		/// <param name="obj">the object to serialize.</param>
		/// <param name="type">The type of the object.</param>
		/// <param name="encoding">The encoding.</param>
		/// <returns>A string containing the xml</returns>
		public static string SerializeToString(object obj, Type type, Encoding encoding)
		{
			XmlSerializer serializer = new XmlSerializer(type);
			using (MemoryStream stream = new MemoryStream())
			{
				// Unlike the other overload, this output keeps an XML declaration naming the given
				// encoding. The bytes are decoded with that same encoding.
				XmlTextWriter writer = new XmlTextWriter (stream, encoding);
				serializer.Serialize (writer, obj);
				return new String (encoding.GetChars (stream.ToArray()));
			}
		}
		#endregion Serialization

		#region XmlParsing
		/// <summary>
		/// Read the inner contents of the root element of the "str" xml string.
		/// </summary>
		/// <param name="str">The string to read the contents of</param>
		/// <returns>The inner contents of the string as a string</returns>
		public static string ReadInnerXml(string str)
		{
			string returnStr;
			using (TextReader stream = new StringReader(str))
			{
				using (XmlTextReader reader = new XmlTextReader(stream))
				{
					reader.DtdProcessing = DtdProcessing.Prohibit;
					// MoveToContent skips the declaration, comments and whitespace so that reading
					// starts at the root element.
					reader.MoveToContent();

					// Returns the root's children as markup without the root tags. For example,
					// "<a>x<b>y</b></a>" gives "x<b>y</b>".
					returnStr = reader.ReadInnerXml();
				}
			}
			return returnStr;
		}
		#endregion

		#region Configuration
		#region ReadConfig

		/// <summary>
		/// Attempt to read the value from the configuration; otherwise whatever default value supplied.
		/// </summary>
		/// <param name="key">The first parameter</param>
		/// <returns>The second parameter.</returns>
        public static bool ReadConfig(string key, bool defaultIfKeyNotFound)
		{
            string value = ConfigurationManager.AppSettings[key];
			if(value != null)
			{
                // Only "true" or "false" are accepted, in any case and with surrounding whitespace
                // allowed. Any other value that is present throws FormatException instead of
                // falling back to the default.
                return Convert.ToBoolean(value);
			}
            return defaultIfKeyNotFound;
		}

        public static bool ReadConfigBoolean(string key, bool defaultIfKeyNotFound)
		{
			return Utility.ReadConfig(key, defaultIfKeyNotFound);
		}

		/// <summary>
		/// Attempt to read the value from the configuration; otherwise whatever default value supplied.
		/// </summary>
		/// <param name="key">The first parameter</param>
		/// <returns>The second parameter.</returns>
        public static double ReadConfig(string key, double defaultIfKeyNotFound)
		{
			string value = ConfigurationManager.AppSettings[key];
			if(value != null)
			{
				// Parsed with the current culture, so the decimal separator follows the machine
				// locale. An unparsable value throws instead of falling back to the default.
				return Convert.ToDouble(value);
			}
            return defaultIfKeyNotFound;
		}

        public static double ReadConfigDouble(string key, double defaultIfKeyNotFound)
		{
			return Utility.ReadConfig(key, defaultIfKeyNotFound);
		}

		/// <summary>
		/// Attempt to read the value from the configuration; otherwise, default value supplied.
		/// </summary>
		/// <param name="key">Configuration key item.</param>
		/// <param name="section">Section of the config to read from.</param>
		/// <returns>The second parameter.</returns>
        public static string ReadConfig(string key, string section, string defaultIfKeyNotFound)
		{
			// A missing section falls back to the default. A section whose handler returns
			// anything other than a NameValueCollection throws InvalidCastException at the cast
			// below.
			object configSection = ConfigurationManager.GetSection(section);
            if (configSection == null) {
                return defaultIfKeyNotFound;
            }
			NameValueCollection namedValues = (NameValueCollection) configSection;
			string value = namedValues[key];
			return (value != null) ?  value : defaultIfKeyNotFound;
		}


        public static string ReadConfigString(string key, string section, string defaultIfKeyNotFound)
		{
			return Utility.ReadConfig(key, section, defaultIfKeyNotFound);
		}


		/// <summary>
		/// Attempt to read the value from the configuration; otherwise return defaultIfKeyNotFound.
		/// </summary>
		/// <param name="key">The key to search</param>
		/// <param name="defaultIfKeyNotFound">The default value.</param>
		/// <returns>The value or what's contained in defaultIfKeyNotFound.</returns>
        public static string ReadConfig(string key, string defaultIfKeyNotFound)
		{

			string value = ConfigurationManager.AppSettings[key];
			// Only a missing key falls back to the default. An empty value is returned as it is.
			return (value != null) ?  value : defaultIfKeyNotFound;
		}

        public static string ReadConfigString(string key, string defaultIfKeyNotFound)
		{
			return Utility.ReadConfig(key, defaultIfKeyNotFound);
		}
		#endregion

		/// <summary>Deletes all files in the working directory when the download indicator file exists.</summary>
		/// <param name="workingDirectory">Directory to clean.</param>
		public static void PostDownloadCleanup (string workingDirectory)
		{
			// Do not require the caller to supply a trailing path separator.
			if (!workingDirectory.EndsWith ("\\"))
			{
				workingDirectory += "\\";
			}
			// A marker file named Download inside the directory gates the cleanup, and without it
			// nothing is touched.
			if (File.Exists (string.Format("{0}Download", workingDirectory)))
			{
				Trace (_switch, TraceLevel.Verbose, String.Format ("Removing all files from directory {0}.", workingDirectory), "Utility", "PostDownloadCleanup");

				// Only top-level files are removed, the marker among them, while subdirectories
				// stay. A locked or read-only file makes File.Delete throw and stops the loop, so
				// later files are left in place.
				string[] files = Directory.GetFiles (workingDirectory);
				foreach (string path in files)
				{
					File.Delete (path);
				}
			}
		}
		
		#endregion
	}

	// Element that carries a raw xml payload and writes it out unchanged.
	public class XmlCarrierNode : XmlElement
	{
		// Need to override this so that the actual object is now the carried xml
		public override string OuterXml
		{
			get
			{
				// Returns the payload text unescaped, so OuterXml yields the carried markup
				// instead of a wrapper element.
				return InnerText;
			}
		}

		/// <summary>
		/// The placeholder name never appears in output written through OuterXml or WriteTo,
		/// because both emit only the payload.
		/// </summary>
		public XmlCarrierNode (string xmlPayload, XmlDocument doc):base (null, "ImASpecialXmlTextCarrierNode", null, doc)
		{
			this.InnerText = xmlPayload;
		}
		
		public override void WriteTo(XmlWriter w)
		{
			// The payload is written raw with no escaping or checks, so it must already be
			// well-formed where it lands.
			w.WriteRaw (InnerText);
		}

		public static XmlNode CreateCarrierNode (string xmlPayload)
		{
			// Each carrier gets a new owner document and is returned as that document's root
			// element.
			XmlDocument null_document = new XmlDocument ();
			XmlElement child = new XmlCarrierNode (xmlPayload, null_document);
			
			null_document.AppendChild (child);
			return null_document.DocumentElement;
		}
	}
}
