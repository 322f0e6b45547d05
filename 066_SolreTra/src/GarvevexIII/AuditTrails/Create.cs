using System.IO;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines an audit of the creation of an item in the Garvevex® Management System.
	/// </summary>
	[System.Serializable()]
	public class Create
	{
		#region INSTANCE PROPERTIES

		/// <summary>
		/// A serializable record of a creation, holding only the resulting status.
		/// </summary>
		[System.Xml.Serialization.XmlElement("status_enum")]
		public EnumWrapper statusEnum;
		#endregion
		
		/// <summary>
		/// Creates an <see cref="Create"/> instance based on the specified argument.
		/// </summary>
		public Create() {}
		
		/// <summary>
		/// Creates an <see cref="Create"/> instance based on the specified argument.
		/// </summary>
		/// <param name="status">The status resulting from the creation.</param>
		public Create(XmlEnum status)
		{
			// Assign the statusEnum property.
			if (status != null)
			{
				// A null status leaves statusEnum null, which Encode writes as a zero enum.
				this.statusEnum = new EnumWrapper(status);
			}
		}
		
		public void Save(BinaryWriter writer)
		{
			EnumWrapper.Save(this.statusEnum, writer);
		}
		
		public void Restore(BinaryReader reader)
		{
			this.statusEnum = EnumWrapper.Restore(reader);
		}

		/// <summary>
		/// Encodes the instance to the given <paramref name="writer"/> in a manner in which it can
		/// be decoded using <see cref="Decode"/>.
		/// </summary>
		/// <param name="writer">The <see cref="BACnetWriter"/> to encode the instance to.</param>
		/// <seealso cref="Decode"/>
		public void Encode(BACnetWriter writer)
		{
			// A zero enum stands in for a missing status so that Decode always has an enum to
			// read.
			XmlEnum nullEnum = new XmlEnum(0, 0);
			// Encode status.
			if ((this.statusEnum != null) && (this.statusEnum.e != null))
			{
				this.statusEnum.e.Encode(writer);
			}
			else
			{
				nullEnum.Encode(writer);
			}
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode"/>
		public static Create Decode(BACnetReader reader)
		{
			// Decode reads exactly one enum, matching the one that Encode always writes.
			XmlEnum statusEnum = XmlEnum.Decode(reader);
			return new Create(statusEnum);
		}
	}
}
