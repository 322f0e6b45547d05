using System.IO;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines an audit of a subsystem event.
	/// </summary>
	[System.Serializable()]
	public class Subsystem
	{
		#region Instance Properites and Attributes

		/// <summary>
		/// A serializable audit of a subsystem change: a description enum plus the values before
		/// and after.
		/// </summary>
		[XmlElement("description_enum")]
		public EnumWrapper descriptionEnum;
		[XmlElement("pre_value")]
		public DataWrapper preValue;
		[XmlElement("post_value")]
		public DataWrapper postValue;
		#endregion
		/// <summary>
		/// These tag numbers match the pre and post value tags in Command and Write.
		/// </summary>
		private const byte PreValueTag = 6;
		private const byte PostValueTag = 7;
		
		/// <summary>
		/// Creates an <see cref="Subsystem"/> instance based on the specified arguments.
		/// </summary>
		public Subsystem() {}
		
		/// <summary>
		/// Creates an <see cref="Subsystem"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="description">The description of the subsystem change.</param>
		/// <param name="preValue">The value prior to the change.</param>
		/// <param name="postValue">The value after the change.</param>
		public Subsystem(XmlEnum description, data preValue, data postValue)
		{
			// Assign the description property.
			if (description != null)
			{
				this.descriptionEnum = new EnumWrapper(description);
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
			// Save and Restore must keep the order description, pre value, post value.
			EnumWrapper.Save(this.descriptionEnum, writer);
			DataWrapper.Save(this.preValue, writer);
			DataWrapper.Save(this.postValue, writer);
		}
		
		public void Restore(BinaryReader reader)
		{
			this.descriptionEnum = EnumWrapper.Restore(reader);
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
			// Encode description.
			if ((this.descriptionEnum != null) && (this.descriptionEnum.e != null))
			{
				this.descriptionEnum.e.Encode(writer);
			}
			else
			{
				// A zero enum stands in for a missing description so the leading field is always
				// present.
				new XmlEnum(0, 0).Encode(writer);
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
		public static Subsystem Decode(BACnetReader reader)
		{
			XmlEnum description = XmlEnum.Decode(reader);
			data preValue = null;
			data postValue = null;
			// Either value may be missing; each is read only when the next context tag matches.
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
			return new Subsystem(description, preValue, postValue);
		}
	}
}
