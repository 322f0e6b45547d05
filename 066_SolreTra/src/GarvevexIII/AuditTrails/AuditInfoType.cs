/*
 * Holds one audit-trail record as a tagged union: actionType wraps an ActionTypeEnum value, and
 * that value decides which one of six payload fields (write, command, create, delete, error,
 * subsystem) is meaningful. The typed constructors reject null and set the tag together with its
 * payload. The value-based constructors and the static Subsystem factory build the payload
 * themselves. A record moves in three forms: XML through the serializer attributes, a binary
 * stream through Save and Restore, and a BACnet stream through Encode and Decode, where a context
 * tag number from 0 to 5 stands for the action type. Each reader must consume fields in the order
 * its writer emits them.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
    [Serializable]
    public class AuditInfoType
    {
        /// <summary>
        /// Wrapped under the AE_SEQ title; its Value is what Save, Restore and Encode switch on, so
        /// it has to agree with whichever payload field is filled.
        /// </summary>
        [XmlElement("action_type_enum")]
        public EnumWrapper actionType;
        /// <summary>
        /// Payload fields: each non-default constructor fills exactly one of them and leaves the
        /// others null.
        /// </summary>
        [XmlElement("write_info")]
        public Write WriteInfo;
        [XmlElement("command_info")]
        public Command CommandInfo;
        [XmlElement("create_info")]
        public Create CreateInfo;
        [XmlElement("delete_info")]
        public Delete DeleteInfo;
        [XmlElement("error_info")]
        public Error ErrorInfo;
        [XmlElement("subsystem_info")]
        public Subsystem SubsystemInfo;

        /// <summary>
        /// Leaves the tag and every payload null; the XML serializer, Restore and the Subsystem
        /// factory use it and fill fields afterwards. Encode on an instance left like this throws
        /// InvalidOperationException.
        /// </summary>
        public AuditInfoType()
        {
        }

        /// <summary>
        /// Used by Decode for each payload kind; the private ActionType setter turns the enum into
        /// an EnumWrapper, so the tag and the payload are set together.
        /// </summary>
        public AuditInfoType(Write write)
        {
            // Rejecting null here means a record tagged WRITE always has a Write payload for Save
            // and Encode to call into.
            if (write == null)
                throw new ArgumentNullException("write");
            ActionType = ActionTypeEnum.WRITE;
            WriteInfo = write;
        }

        public AuditInfoType(Command command)
        {
            if (command == null)
                throw new ArgumentNullException("command");
            ActionType = ActionTypeEnum.COMMAND;
            CommandInfo = command;
        }

        public AuditInfoType(Create create)
        {
            if (create == null)
                throw new ArgumentNullException("create");
            ActionType = ActionTypeEnum.CREATE;
            CreateInfo = create;
        }

        public AuditInfoType(Delete delete)
        {
            if (delete == null)
                throw new ArgumentNullException("delete");
            ActionType = ActionTypeEnum.DELETE;
            DeleteInfo = delete;
        }

        public AuditInfoType(Error errorInfo)
        {
            if (errorInfo == null)
                throw new ArgumentNullException("errorInfo");
            ActionType = ActionTypeEnum.ERRORLOG;
            ErrorInfo = errorInfo;
        }

        public AuditInfoType(Subsystem subsystem)
        {
            if (subsystem == null)
                throw new ArgumentNullException("subsystem");
            ActionType = ActionTypeEnum.SUBSYSTEM;
            SubsystemInfo = subsystem;
        }

        /// <summary>
        /// Constructor - records a command action with the supplied values
        /// </summary>
        /// <param name="cmd">command</param>
        /// <param name="status">status</param>
        /// <param name="preValue">preValue</param>
        /// <param name="postValue">postValue</param>
        public AuditInfoType(XmlCommand cmd, Status status, data preValue, data postValue)
        {
            // Builds the tag directly with the same AE_SEQ title the ActionType setter uses; the
            // Command payload is created from the four arguments, none of which is checked for
            // null here.
            actionType = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SEQ, (ushort)ActionTypeEnum.COMMAND);
            this.CommandInfo = new Command(cmd, status, preValue, postValue);
        }

        /// <summary>
        /// Constructor - records a write action with the supplied values
        /// </summary>
        /// <param name="propId">property ID</param>
        /// <param name="status">status</param>
        /// <param name="preValue">preValue</param>
        /// <param name="postValue">postValue</param>
        public AuditInfoType(ushort propId, Status status, data preValue, data postValue)
        {
            // Same pattern for a write: the Write payload is created from the property id and the
            // two values, and the tag is set to WRITE alongside it.
            actionType = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SEQ, (ushort)ActionTypeEnum.WRITE);
            this.WriteInfo = new Write(propId, status, preValue, postValue);
        }

        /// <summary>
        /// Constructor - records a subsystem action with the supplied value
        /// </summary>
        /// <param name="status">status value to be recorded</param>
        public AuditInfoType(Status status)
        {
            actionType = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SEQ, (ushort)ActionTypeEnum.SUBSYSTEM);
            Subsystem subsystem = new Subsystem();
            // The description is filed under the AE_SUBSYSTEMS title with the Status value cast to
            // ushort, whereas the static Subsystem factory files its value under AE_USER.
            subsystem.descriptionEnum = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SUBSYSTEMS, (ushort)status);
            this.SubsystemInfo = subsystem;

        }

        /// <summary>
        /// Private and write-only: it wraps an ActionTypeEnum in an AE_SEQ EnumWrapper, and
        /// XmlIgnore keeps the serializer from treating it as a member, since XML goes through
        /// actionType instead.
        /// </summary>
        [XmlIgnore]
        private ActionTypeEnum ActionType
        {
            set
            {
                actionType = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SEQ, (ushort)value);
            }
        }

        /// <summary>
        /// Creates a new record of a "Subsystem"-type event.
        /// </summary>
        /// <param name="auditStringEnumId">string id</param>
        /// <returns>An AuditInfoType.</returns>
        public static AuditInfoType Subsystem(AuditStrings auditStringEnumId)
        {
            // Starts from the empty constructor, so every payload except SubsystemInfo stays null.
            AuditInfoType info = new AuditInfoType();
            info.actionType = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_SEQ, (ushort)ActionTypeEnum.SUBSYSTEM);
            Subsystem subsystem = new Subsystem();
            subsystem.descriptionEnum = new EnumWrapper((ushort)EnumWrapper.EnumEditedTitles.AE_USER, (ushort)auditStringEnumId);
            info.SubsystemInfo = subsystem;

            return info;
        }

        /// <summary>
        /// Writes the tag first, then the matching payload through its own Save. A tag value
        /// outside the six cases writes the tag alone, and a tag whose payload field is null throws
        /// NullReferenceException. Example: a WRITE record emits the EnumWrapper bytes followed by
        /// the Write bytes.
        /// </summary>
        public static void Save(AuditInfoType info, System.IO.BinaryWriter writer)
        {
            EnumWrapper.Save(info.actionType, writer);
            switch (info.actionType.e.Value)
            {
                case (ushort)ActionTypeEnum.WRITE:
                    info.WriteInfo.Save(writer);
                    return;
                case (ushort)ActionTypeEnum.COMMAND:
                    info.CommandInfo.Save(writer);
                    return;
                case (ushort)ActionTypeEnum.CREATE:
                    info.CreateInfo.Save(writer);
                    return;
                case (ushort)ActionTypeEnum.DELETE:
                    info.DeleteInfo.Save(writer);
                    return;
                case (ushort)ActionTypeEnum.ERRORLOG:
                    info.ErrorInfo.Save(writer);
                    return;
                case (ushort)ActionTypeEnum.SUBSYSTEM:
                    info.SubsystemInfo.Save(writer);
                    return;
            }
        }

        /// <summary>
        /// Reads the tag that Save wrote, then creates the payload it names and lets that payload
        /// read its own bytes. For a tag value outside the six cases nothing more is read and all
        /// payloads stay null.
        /// </summary>
        public static AuditInfoType Restore(System.IO.BinaryReader reader)
        {
            AuditInfoType info = new AuditInfoType();
            info.actionType = EnumWrapper.Restore(reader);
            switch (info.actionType.e.Value)
            {
                case (ushort)ActionTypeEnum.WRITE:
                    info.WriteInfo = new Write();
                    info.WriteInfo.Restore(reader);
                    break;
                case (ushort)ActionTypeEnum.COMMAND:
                    info.CommandInfo = new Command();
                    info.CommandInfo.Restore(reader);
                    break;
                case (ushort)ActionTypeEnum.CREATE:
                    info.CreateInfo = new Create();
                    info.CreateInfo.Restore(reader);
                    break;
                case (ushort)ActionTypeEnum.DELETE:
                    info.DeleteInfo = new Delete();
                    info.DeleteInfo.Restore(reader);
                    break;
                case (ushort)ActionTypeEnum.ERRORLOG:
                    info.ErrorInfo = new Error();
                    info.ErrorInfo.Restore(reader);
                    break;
                case (ushort)ActionTypeEnum.SUBSYSTEM:
                    info.SubsystemInfo = new Subsystem();
                    info.SubsystemInfo.Restore(reader);
                    break;
            }

            return info;
        }

        #region Superceded BACnetAuditInformation

        // Tag Numbers
        private const byte WriteTag = 0;
        /// <summary>
        /// These context tag numbers are shared by Encode and Decode; changing one alters the
        /// BACnet wire format in both directions.
        /// </summary>
        private const byte CommandTag = 1;
        private const byte CreateTag = 2;
        private const byte DeleteTag = 3;
        private const byte ErrorTag = 4;
        private const byte SubsystemTag = 5;

        /// <summary>
        /// Wraps the payload between an opening and a closing context tag chosen by the action
        /// type. For example, DELETE gives open tag 3, the Delete encoding, then close tag 3. A
        /// null wrapper, a null inner value or an action type outside the six cases throws
        /// InvalidOperationException instead of emitting nothing.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            if (actionType != null && actionType.e != null)
            {
                switch (actionType.e.Value)
                {
                    case (ushort)ActionTypeEnum.WRITE:
                        writer.WriteOpenCS(WriteTag);
                        this.WriteInfo.Encode(writer);
                        writer.WriteCloseCS(WriteTag);
                        break;
                    case (ushort)ActionTypeEnum.COMMAND:
                        writer.WriteOpenCS(CommandTag);
                        this.CommandInfo.Encode(writer);
                        writer.WriteCloseCS(CommandTag);
                        break;
                    case (ushort)ActionTypeEnum.CREATE:
                        writer.WriteOpenCS(CreateTag);
                        this.CreateInfo.Encode(writer);
                        writer.WriteCloseCS(CreateTag);
                        break;
                    case (ushort)ActionTypeEnum.DELETE:
                        writer.WriteOpenCS(DeleteTag);
                        this.DeleteInfo.Encode(writer);
                        writer.WriteCloseCS(DeleteTag);
                        break;
                    case (ushort)ActionTypeEnum.ERRORLOG:
                        writer.WriteOpenCS(ErrorTag);
                        this.ErrorInfo.Encode(writer);
                        writer.WriteCloseCS(ErrorTag);
                        break;
                    case (ushort)ActionTypeEnum.SUBSYSTEM:
                        writer.WriteOpenCS(SubsystemTag);
                        this.SubsystemInfo.Encode(writer);
                        writer.WriteCloseCS(SubsystemTag);
                        break;
                    default:
                        throw new InvalidOperationException("AuditInfoType did not have a valid action type defined.");
                }

            }
            else
            {
                throw new InvalidOperationException("AuditInfoType did not have a valid action type defined.");
            }
        }

        public static AuditInfoType Decode(BACnetReader reader)
        {
            AuditInfoType result;
            // Only the number of the next context tag is examined here. ReadOpenTag in the chosen
            // branch then reads the opening tag itself.
            byte auditInfoTag = reader.PeekAtTagNumberCS();
            switch (auditInfoTag)
            {
                case (WriteTag):
                    reader.ReadOpenTag(WriteTag);
                    // Goes through the typed constructor, so a null result from Write.Decode would
                    // raise ArgumentNullException.
                    result = new AuditInfoType(Write.Decode(reader));
                    reader.ReadCloseTag(WriteTag);
                    break;

                case (CommandTag):
                    reader.ReadOpenTag(CommandTag);
                    result = new AuditInfoType(Command.Decode(reader));
                    reader.ReadCloseTag(CommandTag);
                    break;

                case (CreateTag):
                    reader.ReadOpenTag(CreateTag);
                    result = new AuditInfoType(Create.Decode(reader));
                    reader.ReadCloseTag(CreateTag);
                    break;

                case (DeleteTag):
                    reader.ReadOpenTag(DeleteTag);
                    result = new AuditInfoType(Delete.Decode(reader));
                    reader.ReadCloseTag(DeleteTag);
                    break;

                case (ErrorTag):
                    reader.ReadOpenTag(ErrorTag);
                    result = new AuditInfoType(Error.Decode(reader));
                    reader.ReadCloseTag(ErrorTag);
                    break;

                case (SubsystemTag):
                    reader.ReadOpenTag(SubsystemTag);
                    // Qualified with the namespace because inside this class the bare name
                    // Subsystem also names the static factory method.
                    result = new AuditInfoType(AuditTrails.Subsystem.Decode(reader));
                    reader.ReadCloseTag(SubsystemTag);
                    break;

                // Any tag number other than 0 to 5 is rejected rather than skipped.
                default:
                    throw new InvalidOperationException("Invalid AuditInfoType BACnet payload");
            }
            return result;
        }
        #endregion
    }
}
