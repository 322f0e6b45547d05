using System;
using System.IO;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.AuditTrails.Collections;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines a log message of an error associated with an item.
	/// </summary>
	[System.Serializable()]
	public class Error
	{
		#region INSTANCE PROPERTIES

		/// <summary>
		/// A serializable log of an error, holding a single message string.
		/// </summary>
		[System.Xml.Serialization.XmlElement("error_string")]
		public string errorStr;
		#endregion
		
		/// <summary>
		/// Creates an <see cref="Error"/> instance based on the specified arguments.
		/// </summary>
		public Error() {}
		
		/// <summary>
		/// Creates an <see cref="Error"/> instance based on the specified <paramref name="error"/>.
		/// </summary>
		public Error(string error)
		{
			this.errorStr = error;
		}

		public void Save(BinaryWriter writer)
		{
			// Written through StringUtility, so Restore must read it back with the matching
			// RestoreString.
			StringUtility.SaveString(this.errorStr, writer);
		}
		
		public void Restore(BinaryReader reader)
		{
			this.errorStr = StringUtility.RestoreString(reader);
		}

		/// <summary>
		/// Encodes the instance to the given <paramref name="writer"/> in a manner in which it can
		/// be decoded using <see cref="Decode"/>.
		/// </summary>
		/// <param name="writer">The <see cref="BACnetWriter"/> to encode the instance to.</param>
		/// <seealso cref="Decode"/>
		public void Encode(BACnetWriter writer)
		{
			// The message is written as an application string with no tag; Decode reads one string
			// back in the same position.
			writer.WriteStringAP(this.errorStr);
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode"/>
		public static Error Decode(BACnetReader reader)
		{
			return new Error(reader.ReadStringAP());
		}
	}
}
