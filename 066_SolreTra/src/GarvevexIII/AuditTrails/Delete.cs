using System.IO;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines an audit of the deletion of an item in the Garvevex® Management System.
	/// </summary>
	[System.Serializable]
 	public class Delete
	{
		#region INSTANCE PROPERTIES

		/// <summary>
		/// A serializable record of a deletion, holding only the resulting status.
		/// </summary>
		[System.Xml.Serialization.XmlElement("status_enum")]
		public EnumWrapper statusEnum;
		#endregion

		/// <summary>
		/// Creates an <see cref="Delete"/> instance based on the specified arguments.
		/// </summary>
		public Delete() {}
		
		/// <summary>
		/// Creates an <see cref="Delete"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="status">The status resulting from the creation.</param>
		public Delete(XmlEnum status)
		{
			// Assign the statusEnum property.
			if (status != null)
			{
				// A null status leaves statusEnum null; Save hands that null to EnumWrapper.Save.
				this.statusEnum = new EnumWrapper(status);
			}
		}

		public void Save(BinaryWriter writer)
		{
			// Restore must read in the same format that Save writes here.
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
			// Encode status.
			if ((this.statusEnum != null) && (this.statusEnum.e != null))
			{
				this.statusEnum.e.Encode(writer);
			}
			else
			{
				// A zero enum keeps the wire layout fixed when no status is set.
				new XmlEnum(0, 0).Encode(writer);
			}
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode"/>
		public static Delete Decode(BACnetReader reader)
		{
			// A zero enum from the wire is passed on as a status; it is not turned back into null.
			return new Delete(XmlEnum.Decode(reader));
		}
	}
}
