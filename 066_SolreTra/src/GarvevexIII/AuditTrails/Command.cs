using System.IO;
using System.Collections;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines a log message of a command to an object's property.
	/// </summary>
	[System.Serializable()]
	public class Command
	{
		#region INSTANCE PROPERTIES

		/// <summary>
		/// A serializable log of one command: command and status enums, the values before and
		/// after, and the command parameters.
		/// </summary>
		[XmlElement("command_enum")]
		public EnumWrapper commandEnum;
		[XmlElement("status_enum")]
		public EnumWrapper statusEnum;
		[XmlElement("number_parameters")]
		public int nbrParameters = 0;
		[XmlElement("pre_value")]
		public DataWrapper preValue;
		[XmlElement("post_value")]
		public DataWrapper postValue;
		[XmlArrayItem("parameter")]
		public DataWrapper[] parameters;
		#endregion
		
		#region CONSTANTS
		/// <summary>
		/// Context tag numbers on the BACnet wire; Decode matches each optional section against
		/// these, so a change breaks reading older data.
		/// </summary>
		private const byte preValueTag = 6;
		private const byte postValueTag = 7;
		private const byte parametersTag = 8;
		private const byte paramTag = 9;
		#endregion
		
		/// <summary>
		/// Creates a <see cref="Command"/> instance based on the specified arguments.
		/// </summary>
		public Command() {}
		
		/// <summary>
		/// Creates a <see cref="Command"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="cmd">The command being performed.</param>
		/// <param name="status">The resulting <see cref="Status"/> of the command.</param>
		/// <param name="preValue">The current value of the item prior to the command.</param>
		/// <param name="postValue">The resulting value of the item after to the command.</param>
		public Command(CoreXmlDatatypes.XmlCommand cmd, Status status, data preValue, data postValue)
		{
			// UserId is used in place of Id whenever it is set; Convert.ToUInt16 throws on a value
			// outside 0 to 65535.
			CommandId cmdId = (CommandId)System.Convert.ToUInt16(cmd.UserId == null ? cmd.Id : cmd.UserId);
			this.commandEnum = new EnumWrapper(cmdId);
			this.statusEnum = new EnumWrapper(status);
			// cmd.Parameters must not be null; an empty array gives zero parameters and an empty,
			// non-null array.
			this.nbrParameters = cmd.Parameters.Length;
			this.parameters = new DataWrapper[this.nbrParameters];
			for (int i = 0; i < this.nbrParameters; i++)
				this.parameters[i] = new DataWrapper(cmd.Parameters[i].Data);
			if (preValue != null)
				this.preValue = new DataWrapper(preValue);
			if (postValue != null)
				this.postValue = new DataWrapper(postValue);
		}

		/// <summary>
		/// Creates a <see cref="Command"/> instance based on the specified arguments.
		/// </summary>
		/// <param name="command">The <see cref="XmlEnum"/> representation of the command being performed.</param>
		/// <param name="status">The resulting <see cref="Status"/> of the command.</param>
		/// <param name="preValue">The current value of the item prior to the command.</param>
		/// <param name="postValue">The resulting value of the item after to the command.</param>
		/// <param name="parameters">The parameters of the command.</param>
		public Command(XmlEnum command, XmlEnum status, data preValue, data postValue, ICollection parameters)
		{
			// Assign the command property.
			if (command != null)
			{
				// Null arguments leave their fields null; Encode writes a zero enum in their
				// place.
				this.commandEnum = new EnumWrapper(command);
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
			// Assign the command parameters.
			if (parameters != null)
			{
				// Allocate the parameter wrappers.
				this.nbrParameters = parameters.Count;
				this.parameters = new DataWrapper[parameters.Count];
				// Loop through the provided parameters to populate the parameter wrappers.
				int index = 0;
				// Every element must be a data value, or the foreach cast throws
				// InvalidCastException.
				foreach (data parameter in parameters)
				{
					this.parameters[index] = new DataWrapper(parameter);
					index++;
				}
			}
		}

		public void Save(BinaryWriter writer)
		{
			EnumWrapper.Save(this.commandEnum, writer);
			EnumWrapper.Save(this.statusEnum, writer);
			// The count is written before the values and Restore reads in this same order; when it
			// does not match the array length, Save throws or leaves values out.
			writer.Write(this.nbrParameters);
			DataWrapper.Save(this.preValue, writer);
			DataWrapper.Save(this.postValue, writer);
			// Loops on nbrParameters, so a parameters array that is null while the count is above
			// zero throws here.
			for (int i = 0; i < this.nbrParameters; i++)
				DataWrapper.Save(this.parameters[i], writer);
		}
		
		public void Restore(BinaryReader reader)
		{
			this.commandEnum = EnumWrapper.Restore(reader);
			this.statusEnum = EnumWrapper.Restore(reader);
			this.nbrParameters = reader.ReadInt32();
			this.preValue = DataWrapper.Restore(reader);
			this.postValue = DataWrapper.Restore(reader);
			// With a count of zero, parameters is left as it was rather than set to an empty
			// array.
			if (this.nbrParameters > 0)
			{
				this.parameters = new DataWrapper[this.nbrParameters];
				for (int i = 0; i < this.nbrParameters; i++)
					this.parameters[i] = DataWrapper.Restore(reader);
			}
		}

		/// <summary>
		/// Encodes the instance to the given <paramref name="writer"/> in a manner in which it can
		/// be decoded using <see cref="Decode"/>.
		/// </summary>
		/// <param name="writer">The <see cref="BACnetWriter"/> to encode the instance to.</param>
		/// <seealso cref="Decode"/>
		public void Encode(BACnetWriter writer)
		{
			// A missing enum is written as a zero enum, so the fixed leading fields are always
			// present for Decode.
			XmlEnum nullEnum = new XmlEnum(0, 0);
			// Encode command.
			if ((this.commandEnum != null) && (this.commandEnum.e != null))
			{
				this.commandEnum.e.Encode(writer);
			}
			else
			{
				nullEnum.Encode(writer);
			}
			// Encode status.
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
				writer.WriteOpenCS(preValueTag);
				this.preValue.Encode(writer);
				writer.WriteCloseCS(preValueTag);
			}
			// Encode postValue.
			if (postValue != null)
			{
				writer.WriteOpenCS(postValueTag);
				this.postValue.Encode(writer);
				writer.WriteCloseCS(postValueTag);
			}
			// Encode parameters.
			if (this.parameters != null)
			{
				// An empty parameters array still writes the open and close tags; only null leaves
				// the section out.
				writer.WriteOpenCS(parametersTag);
				for (int index = 0; index < this.parameters.Length; index++)
				{
					writer.WriteOpenCS(paramTag);
					// A null entry in parameters throws here.
					this.parameters[index].Encode(writer);
					writer.WriteCloseCS(paramTag);
				}
				writer.WriteCloseCS(parametersTag);
			}
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode"/>
		public static Command Decode(BACnetReader reader)
		{
			XmlEnum commandEnum = XmlEnum.Decode(reader);
			XmlEnum statusEnum = XmlEnum.Decode(reader);
			data preValue = null;
			data postValue = null;
			ArrayList parameters = null;
			// The optional sections are found by peeking at the next tag, so their order on the
			// wire must stay pre, post, then parameters.
			if (reader.PeekAtTagNumber() == preValueTag)
			{
				reader.ReadOpenTag(preValueTag);
				preValue = data.Decode(reader);
				reader.ReadCloseTag(preValueTag);
			}
			if (reader.PeekAtTagNumber() == postValueTag)
			{
				reader.ReadOpenTag(postValueTag);
				postValue = data.Decode(reader);
				reader.ReadCloseTag(postValueTag);
			}
			if (reader.PeekAtTagNumber() == parametersTag)
			{
				reader.ReadOpenTag(parametersTag);
				// An empty parameters section decodes as null parameters, so an empty array does
				// not survive a round trip.
				if (reader.PeekAtTagNumber() == paramTag)
				{
					parameters = new ArrayList();
					while (reader.PeekForOpenCS(paramTag))
					{
						reader.ReadOpenTag(paramTag);
						parameters.Add(data.Decode(reader));
						reader.ReadCloseTag(paramTag);
					}
				}
				reader.ReadCloseTag(parametersTag);
			}
			// The decoded nbrParameters comes from the parameter count, or stays 0 when there are
			// none.
			return new Command(commandEnum, statusEnum, preValue, postValue, parameters);
		}
	}
}
