using System.IO;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines a log of a write to a property on an item in the Garvevex® Management System.
	/// </summary>
	[System.Serializable()]	
	public class Write
	{
		#region INSTANCE PROPERTIES

		/// <summary>
		/// A serializable log of a property write: property and status enums plus the values before
		/// and after.
		/// </summary>
		[System.Xml.Serialization.XmlElement("property_enum")]
		public EnumWrapper propertyEnum;
		[System.Xml.Serialization.XmlElement("status_enum")]
		public EnumWrapper statusEnum;
		[System.Xml.Serialization.XmlElement("pre_value")]
		public DataWrapper preValue;
		[System.Xml.Serialization.XmlElement("post_value")]
		public DataWrapper postValue;
		#endregion
		private const byte PreValueTag = 6;
		private const byte PostValueTag = 7;
		
		/// <summary>
		/// Creates an <see cref="Write"/> instance based on the specified arguments.
		/// </summary>
		public Write() {}
		
		/// <summary>
		/// Creates an <see cref="Write"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="propId">The property identifier being written to.</param>
		/// <param name="status">The resulting <see cref="Status"/> of the command.</param>
		/// <param name="preValue">The current value of the item prior to the write.</param>
		/// <param name="postValue">The resulting value of the item after to the write.</param>
		public Write(ushort propId, Status status, data preValue, data postValue)
		{
			// Fixed enum set numbers for property and status; changing them alters what these
			// enums mean when decoded.
			this.propertyEnum = new EnumWrapper((ushort)EnumSets.AttributeNums, propId);
			// Casts the Status value straight to ushort, so its numeric value is what gets stored.
			this.statusEnum = new EnumWrapper((ushort)516, (ushort)status);
			if (preValue != null)
				this.preValue = new DataWrapper(preValue);
			if (postValue != null)
				this.postValue = new DataWrapper(postValue);
		}

		/// <summary>
		/// Creates a <see cref="Write"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="prop">The <see cref="XmlEnum"/> representation of the property being written.</param>
		/// <param name="status">The resulting <see cref="Status"/> of the write.</param>
		/// <param name="preValue">The current value of the item prior to the command.</param>
		/// <param name="postValue">The resulting value of the item after to the write.</param>
		public Write(XmlEnum prop, XmlEnum status, data preValue, data postValue)
		{
			// Assign the prop property.
			if (prop != null)
			{
				this.propertyEnum = new EnumWrapper(prop);
			}
			// Assign the status property.
			if (status != null)
			{
				this.statusEnum = new EnumWrapper(status);
			}
			// Assign the preValue property.
			if (preValue != null)
			{
				this.preValue = new DataWrapper(preValue);
			}
			// Assign the postValue property.
			if (postValue != null)
			{
				this.postValue = new DataWrapper(postValue);
			}
		}

		public void Save(BinaryWriter writer)
		{
			EnumWrapper.Save(this.propertyEnum, writer);
			EnumWrapper.Save(this.statusEnum, writer);
			DataWrapper.Save(this.preValue, writer);
			DataWrapper.Save(this.postValue, writer);
		}
		
		public void Restore(BinaryReader reader)
		{
			this.propertyEnum = EnumWrapper.Restore(reader);
			this.statusEnum = EnumWrapper.Restore(reader);
			this.preValue = DataWrapper.Restore(reader);
			this.postValue = DataWrapper.Restore(reader);
		}

		/// <summary>
		/// Encodes the instance to the given <paramref name="writer"/> in a manner in which it can
		/// be decoded using <see cref="Decode"/>.
		/// </summary>
		/// <param name="writer">The <see cref="BACnetWriter"/> to encode the instance to.</param>
		/// <seealso cref="Decode"/>
		public void Encode(BACnetWriter writer)
		{
			// Missing enums are written as zero so the two leading fields are always present.
			XmlEnum nullEnum = new XmlEnum(0, 0);
			// Encode propertyEnum.
			if ((this.propertyEnum != null) && (this.propertyEnum.e != null))
			{
				this.propertyEnum.e.Encode(writer);
			}
			else
			{
				nullEnum.Encode(writer);
			}				
			// Encode statusEnum.
			if ((this.statusEnum != null) && (this.statusEnum.e != null))
			{
				this.statusEnum.e.Encode(writer);
			}
			else
			{
				nullEnum.Encode(writer);
			}
			// Encode preValue.
			if (this.preValue != null)
			{
				writer.WriteOpenCS(PreValueTag);
				this.preValue.Encode(writer);
				writer.WriteCloseCS(PreValueTag);
			}
			// Encode postValue.
			if (this.postValue != null)
			{
				writer.WriteOpenCS(PostValueTag);
				this.postValue.Encode(writer);
				writer.WriteCloseCS(PostValueTag);
			}			
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode"/>
		public static Write Decode(BACnetReader reader)
		{
			data preValue = null;
			data postValue = null;
			// The two enums are read first, in the same order as Encode, before the optional
			// tagged values.
			XmlEnum propertyEnum = XmlEnum.Decode(reader);
			XmlEnum statusEnum = XmlEnum.Decode(reader);
			// Each optional value is read only when its tag comes next, which keeps pre before
			// post on the wire.
			if (reader.PeekAtTagNumberCS() == PreValueTag)
			{
				reader.ReadOpenTag(PreValueTag);
				preValue = data.Decode(reader);
				reader.ReadCloseTag(PreValueTag);
			}
			if (reader.PeekAtTagNumberCS() == PostValueTag)
			{
				reader.ReadOpenTag(PostValueTag);
				postValue = data.Decode(reader);
				reader.ReadCloseTag(PostValueTag);
			}
			return new Write(propertyEnum, statusEnum, preValue, postValue);
		}
	}
}
