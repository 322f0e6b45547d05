using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Diagnostics;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	// *****************************************************
	//					N1UI-UI & FC COMMANDS
	// *****************************************************

	/// <summary>	
	/// <para>Description: </para><p>
	/// 	Replacement for the native Garvevex Command struct
	/// </p>
	/// <para>Purpose: </para><p>
	/// 	Created in order to expose the functions of the Command struct to a .Net framework class.
	/// </p>
	/// </summary>
	[GarvevexSerializableValue("command")]
	[Serializable]
	public class Command : CustomSerializableObject
	{
		// Public types
		/// <summary>
		/// Enumerator for defining the type of XML command element that represents the data stored
		/// </summary>
		public enum CommandElements
		{
			/// <summary>
			/// if CommandElements is set to CmdParamsElem, then the type of XML element that represents the data stored in the command is "parameters"
			/// </summary>
			CmdParamsElem = 1,

			/// <summary>
			/// if CommandElements is set to CmdEnumElem, then the type of XML element that represents the data stored in the command is "enum"
			/// </summary>
			CmdEnumElem,

			/// <summary>
			/// if CommandElements is set to CmdErrElem, then the type of XML element that represents the data stored in the command is "error"
			/// </summary>
			CmdErrElem
		};

		/// <summary>
		/// Selects which attribute, userId or id, is written; the ID and UserID setters flip it, so
		/// the last one set wins.
		/// </summary>
		private bool isUserID;
		private ushort userID;
		private ushort id;
		/// <summary>
		/// Chooses which payload Serialize writes; for a new Command() it is 0, no defined member,
		/// so nothing is written inside the command.
		/// </summary>
		private CommandElements elemType;
		private CustomSerializableGarvevexEnum cmdEnum;
		private GarvevexError cmdError;
		private CommandParameter[] parameters;

		/// <summary>
		/// Method <c>IsUserID</c> Returns true if a userID element is included in the command, 
		/// false if an ID element is included
		/// </summary>
		public bool IsUserID { get { return isUserID; } }
		/// <summary>
		/// Method <c>ID</c> sets and gets the command ID element it's the command id wasn't set 
		/// it will return 0
		/// </summary>
		public ushort ID { get { return id; } set { id = value; isUserID = false; } }
		/// <summary>
		/// Method <c>UserID</c> sets and gets the userID element it's the command id wasn't set 
		/// it will return 0
		/// </summary>
		public ushort UserID { get { return userID; } set { userID = value; isUserID = true; } }
		/// <summary>
		/// gets the commandElements enumerator
		/// </summary>
		public CommandElements ElemType
		{
			get { return elemType; }
		}
		/// <summary>
		/// sets and gets the object's ErrorCode
		/// </summary>
		public GarvevexError CmdError
		{
			get { return cmdError; }
			// Each payload setter switches elemType; the other payload fields keep their values
			// but are no longer serialized.
			set
			{
				cmdError = value;
				elemType = CommandElements.CmdErrElem;
			}
		}
		/// <summary>
		/// sets and gets the object's Garvevex Enum
		/// </summary>
		public CustomSerializableGarvevexEnum CmdEnum
		{
			get { return cmdEnum; }
			set
			{
				cmdEnum = value;
				elemType = CommandElements.CmdEnumElem;
			}
		}
		/// <summary>
		/// sets and gets the object's parameters
		/// </summary>
		public CommandParameter[] Parameters
		{
			get { return parameters; }
			set
			{
				parameters = value;
				elemType = CommandElements.CmdParamsElem;
			}
		}

		/// <summary>
		/// Common Constructor
		/// </summary>
		public Command() : base()
		{ }

		/// <summary>
		/// Internal constructor which takes a 'raw' native Garvevex command
		/// </summary>
		internal Command(ushort cmdID, bool isUserID)
		{
			// This must not be used by the UI, so don't.

			if (isUserID == true)
				userID = cmdID;
			else
				id = cmdID;

			this.isUserID = isUserID;

			elemType = CommandElements.CmdParamsElem;
		}
        /// <summary>
        /// Internal constructor which takes a 'raw' native Garvevex command and enum
        /// </summary>
        internal Command(ushort cmdID, bool isUserID, CustomSerializableGarvevexEnum cmdEnum)
        {
            // This must not be used by the UI, so don't.
            if (isUserID == true)
                userID = cmdID;
            else
                id = cmdID;
            this.isUserID = isUserID;
            this.cmdEnum = cmdEnum;
            elemType = CommandElements.CmdEnumElem;
        }
        /// <summary>
        /// Internal constructor which takes a 'raw' native Garvevex command and error
        /// </summary>
        internal Command(ushort cmdID, bool isUserID, GarvevexError cmdError)
        {
            // This must not be used by the UI, so don't.
            if (isUserID == true)
                userID = cmdID;
            else
                id = cmdID;
            this.isUserID = isUserID;
            this.cmdError = cmdError;
            elemType = CommandElements.CmdErrElem;
        }

		/// <summary>
		/// Internal constructor which takes a 'raw' native Garvevex command and parameter
		/// </summary>
		internal Command(ushort cmdID, bool isUserID, CommandParameter[] parameters)
		{
			// This must not be used by the UI, so don't.
			if (isUserID == true)
				userID = cmdID;
			else
				id = cmdID;
			this.isUserID = isUserID;
			this.parameters = parameters;
			elemType = CommandElements.CmdParamsElem;
		}
		/// <summary>
		/// Constructor that takes a command id and an array of parameters
		/// </summary>
		public Command(CommandId cmdId, bool isUserID, params object[] parameters)
		{
			// isUserID decides which of userID or id receives the value; the other stays 0.
			if (isUserID == true)
				userID = (ushort)cmdId;
			else
				id = (ushort)cmdId;
			this.isUserID = isUserID;
			this.parameters = new CommandParameter[parameters.Length];
			for (int i = 0; i < parameters.Length; i++)
				this.Parameters[i] = new CommandParameter(parameters[i]);

			elemType = CommandElements.CmdParamsElem;
		}
	    /// <summary>
		/// Constructor that takes a command id and an array of parameters
		/// </summary>
		public Command(ushort cmdId, params object[] parameters)
			: this(cmdId, false)
		{

			// This constructor always stores the value as ID, never as UserID.
			this.parameters = new CommandParameter[parameters.Length];
			for (int i = 0; i < parameters.Length; i++)
				this.Parameters[i] = new CommandParameter(parameters[i]);

			elemType = CommandElements.CmdParamsElem;
		}

		/// <summary>
		/// For Custom Serialization: Intended to be XML representation of the class
		/// <c>Serialize</c>
		/// </summary>
		public override void Serialize(XmlWriter wrtr)
		{
			try
			{
				wrtr.WriteRaw("");
				wrtr.WriteStartElement("command");
				if (isUserID == true)
					wrtr.WriteAttributeString("userId", userID.ToString());
				else
					wrtr.WriteAttributeString("id", id.ToString());

				switch (elemType)
				{
					// An enum payload is written as a single parameter wrapped in
					// parameters/parameter/data, not as a bare enum element.
					case CommandElements.CmdEnumElem:
						wrtr.WriteStartElement("parameters");
						wrtr.WriteStartElement("parameter");
						wrtr.WriteStartElement("data");

						CustomSerializableObject.SerializeGarvevexValue(CmdEnum, wrtr);

						wrtr.WriteEndElement();
						wrtr.WriteEndElement();
						wrtr.WriteEndElement();
						break;
					case CommandElements.CmdErrElem:
						SerializeGarvevexValue(CmdError, wrtr);
						break;
					case CommandElements.CmdParamsElem:
						wrtr.WriteStartElement("parameters");

						// Null parameters still produce an empty parameters element.
						if (parameters != null)
						{
							foreach (CommandParameter cp in parameters)
								cp.Serialize(wrtr);
						}
						wrtr.WriteEndElement();
						break;
					default:
						// Nothing to write.
						break;
				}
				wrtr.WriteEndElement();
			}
			finally
			{
				// Flushing in finally pushes out whatever was written even if a value's
				// serialization throws.
				wrtr.Flush();
			}
		}
		/// <summary>
		/// For Custom Deserialization: cosntruct the object and the necesary sub-objects as well from the XML string
		/// </summary>
		public static new Command Deserialize(string xmlRepresentation)
		{
			return Command.Deserialize(CustomSerializableObject.InitDeserialize(xmlRepresentation));
		}
		// WARNING: we might have a design problem 
		// we are returning a full serialized object from a static subroutine
		public static new Command Deserialize(XmlReader rdr)
		{
			bool success;

			try
			{
				// Skips a declaration, comments and whitespace so the check sees the first
				// element.
				rdr.MoveToContent();
				success = (rdr.IsStartElement("command"));
			}
			catch (System.Xml.XmlException xmlEx)
			{
				throw new System.Xml.XmlException("This is not valid Command XML.", xmlEx);
			}

			if (success == false)
				throw new System.Xml.XmlException("The root element of the XML string passed to this method is expected to be <command>", null);

			Command cmd = new Command();
			// When both attributes are present, userId wins; UInt16.Parse throws on text that is
			// not a number in 0..65535.
			string id = rdr.GetAttribute("userId");
			if (id == null)
			{
				id = rdr.GetAttribute("id");
				if (id == null)
				{
					Trace.WriteLine(TraceLevel.Error, "XML is malformed.\tA command element does not have either a userId or an id attribute.", "Command", "Deserialize");
					throw new System.Xml.XmlException("XML is malformed.\tA command element does not have either a userId or an id attribute.", null);
				}
				cmd.ID = UInt16.Parse(id);
			}
			else
				cmd.UserID = UInt16.Parse(id);

			// An empty command element is rejected: one of parameters, error or enum must follow.
			if (!rdr.IsEmptyElement)
			{
				rdr.Read();
				try
				{
					rdr.MoveToContent();
					success = (rdr.IsStartElement("parameters") == true ||
						rdr.IsStartElement("error") == true ||
						rdr.IsStartElement("enum") == true);
				}
				catch (System.Xml.XmlException xmlEx)
				{
					throw new System.Xml.XmlException("This is not valid Command XML.", xmlEx);
				}

				if (success == false)
					throw new System.Xml.XmlException("The root element of the XML string passed to this method is expected to be <parameters> or <error> or <enum>", null);

				if (rdr.IsStartElement("error"))
					cmd.CmdError = GarvevexError.Deserialize(rdr);
				else
					if (rdr.IsStartElement("enum"))
						cmd.CmdEnum = CustomSerializableGarvevexEnum.Deserialize(rdr);
					else
					{
						// An empty parameters element gives the parameters kind with a null array.
						if (!rdr.IsEmptyElement)
						{

							List<CommandParameter> parameters = new List<CommandParameter>();

							while (rdr.Read())
							{
								if (rdr.IsStartElement("parameter"))
								{
									// Reads consecutive parameter elements; each
									// CommandParameter.Deserialize call must leave the reader past
									// its element for this loop to move on.
									while (rdr.IsStartElement("parameter"))
									{
										parameters.Add(CommandParameter.Deserialize(rdr));
										rdr.MoveToContent();
									}

									if (!parameters.Any()) break;
									cmd.Parameters = parameters.ToArray();
									break;
								}

								// Reaching the parameters end tag without any parameter child
								// leaves Parameters unset, so elemType stays 0.
								if ((rdr.LocalName == "parameters") && !rdr.IsStartElement("parameters")) break;
							}
						}
						else cmd.elemType = CommandElements.CmdParamsElem;

						// Steps past the parameters end tag or the empty parameters element.
						rdr.Read();
					}

				rdr.MoveToContent();

				// The command end tag is consumed only when the reader is on it.
				if (rdr.NodeType == XmlNodeType.EndElement)
					if (rdr.LocalName == "command")
						rdr.ReadEndElement();
			}
			else
				throw new System.Xml.XmlException("The sub-root element of the XML string passed to this method is expected to be <parameters>, <error>, or <enum>", null);
			return cmd;
		}
	}

	// *****************************************************
	//					N1UI-UI & FC COMMAND ENUM
	// *****************************************************
	/// <summary>
	/// Class: GarvevexEnum
	/// <para>Description: </para><p>
	/// 	Custom datatype to provide reference data for an nc attribute
	/// 	An enum is explained more in I/NET - 1st Party API Programmers Guide
	/// 	Appendix C
	/// </p>
	/// <para>Purpose: </para>
	/// </summary>
	[GarvevexSerializableValue("enum")]
	[Serializable]
	public class CustomSerializableGarvevexEnum : GarvevexEnum, ICustomSerializable
	{
		/// <summary>
		/// Constructor that takes in both a setID and a elementId
		/// </summary>
		public CustomSerializableGarvevexEnum(ushort setId, ushort elementId)
			: base(setId, elementId)
		{ }

		/// <summary>
		/// Constructor that takes in only the elementID
        ///
		/// constructs an instance of a GarvevexEnum with an elementId but no setid
		/// </summary>
		public CustomSerializableGarvevexEnum(ushort elementId)
			: base(elementId)
		{ }

		/// <summary>
		/// Wrapper function for base class's serialization functionality
		/// </summary>
		new public string Serialize()
		{
			return CustomSerializableObject.Serialize(this);
		}

		/// <summary>
		/// Method: Serialize
		/// Serializes a Value object into the specified Xml representation writer
		/// </summary>
		public void Serialize(XmlWriter wrtr)
		{
			try
			{
				wrtr.WriteRaw("");
				wrtr.WriteStartElement("enum");
				if (this.setIncluded)
					wrtr.WriteAttributeString("set", this.SetId.ToString());
				// Element id 65532 is written as xsi:nil="1" with no text; Deserialize turns empty
				// content back into 65532.
				if (this.elementId.ToString().Equals("65532"))
				{
					wrtr.WriteAttributeString("xmlns", "xsi", "http://www.w3.org/2000/xmlns/", "http://www.w3.org/2001/XMLSchema-instance");
					wrtr.WriteAttributeString("xsi", "nil", "http://www.w3.org/2001/XMLSchema-instance", "1");
				}
				else
					wrtr.WriteString(this.elementId.ToString());

				wrtr.WriteEndElement();
			}
			finally
			{
				wrtr.Flush();
			}
		}

		/// <summary>
		/// Method: GarvevexEnum.Deserialize
		/// For Custom Deserialization: cosntruct the object and the necesary sub-objects as well from the XML string
		/// </summary>
		public static new CustomSerializableGarvevexEnum Deserialize(string xmlRepresentation)
		{
			return CustomSerializableGarvevexEnum.Deserialize(CustomSerializableObject.InitDeserialize(xmlRepresentation));
		}
		/// <summary>
		/// Method: GarvevexEnum.Deserialize
		/// construct the object and the necesary sub-objects as well from the XML node
		/// </summary>
		public static new CustomSerializableGarvevexEnum Deserialize(XmlReader rdr)
		{
			bool success;

			try
			{
				success = rdr.IsStartElement("enum");
			}
			catch (System.Xml.XmlException xmlEx)
			{
				throw new System.Xml.XmlException("This is not valid GarvevexEnum XML.", xmlEx);
			}

			if (success == false)
				throw new System.Xml.XmlException("The root element of the XML string passed to this method is expected to be <enum>", null);

			// Starts with element id 65535 and no set; the set attribute, when present, overrides
			// SetId.
			CustomSerializableGarvevexEnum tmpResult = new CustomSerializableGarvevexEnum(65535);
			string id = rdr.GetAttribute("set");
			if (id != null)
				tmpResult.SetId = ushort.Parse(id);

			string elemId = null;
			if (!rdr.IsEmptyElement)
			{
				// ReadInnerXml moves the reader past the element's end tag; whitespace or
				// non-numeric content makes ushort.Parse throw.
				elemId = rdr.ReadInnerXml();
				if (elemId != null && elemId != string.Empty)
					tmpResult.ElementId = ushort.Parse(elemId);
			}
			// An empty element or empty content both give 65532, the same value Serialize writes
			// as nil.
			if (string.IsNullOrEmpty(elemId))
			{
				tmpResult.ElementId = ushort.Parse("65532");
				rdr.Read();
			}

			return tmpResult;
		}

		/// <summary>
		///  Common usage
		/// </summary>
		public override string ToString()
		{
			// Gives, for example, "3:17" with a set and "No Set:17" without one.
			return (((this.setIncluded) ? setId.ToString() : "No Set") + ":" + elementId.ToString());
		}
	}
}
