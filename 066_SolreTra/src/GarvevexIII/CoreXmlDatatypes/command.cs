using SolreTra.Garvevex;
using SolreTra.GarvevexIII.Constants;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>
    /// Command element.  A command is simply a description of the action to take (identified) and the set of parameters to use with the action. There are two indexing systems supported, the original
    /// system which used just ID and the newer system which handles both user commands and internal commands being well defined.  In the original internal command system, both the system (user or internal)
    /// and the command (ID) was retained by using the numbers 25-49 for commands reserved for us. Obviously, this wasn't the best plan, so we moved this to use to userId for user commands and id for internal ones.
    /// Therefore response messages or option messages for internal commands in the new system will leave userid unspecified.
    /// </summary>
    [XmlType("command", Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot("command", Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = false)]
    public class XmlCommand
    {
        [XmlArray("parameters")]
        [XmlArrayItem("parameter")]
        public XmlCommandParameter[] Parameters;

        [XmlElement("enum")]
        public XmlEnum Enum;

        [XmlElement("error")]
        public error Error;

        [XmlAttribute("id", DataType = "integer")]
        public string Id;

        [XmlAttribute("userId", DataType = "integer")]
        public string UserId;

        [XmlAttribute("userCmdName")]
        public string UserCmdName;

        [XmlAttribute("namePropId", DataType = "integer")]
        public string NamePropId;

        [XmlAttribute("classId", DataType = "integer")]
        public string ClassId;

        [XmlAttribute("access", DataType = "integer")]
        public string Access;

        [XmlAttribute("internal")]
        [DefaultValue(false)]
        public bool IsInternal;

        [XmlAttribute("default")]
        [DefaultValue(false)]
        public bool IsDefault;

        [XmlAttribute("prioritized")]
        [DefaultValue(false)]
        public bool IsPrioritized;

        [XmlAttribute("priority", DataType = "integer")]
        public string Priority;

        public XmlCommand() { }

        /// <summary>
        /// Exactly one of UserId or Id is set, so internal commands leave userId out of the output
        /// and user commands leave id out.
        /// </summary>
        private XmlCommand( CommandId id, ICollection<XmlCommandParameter> parameters, bool isUserCmd ) {
            if ( isUserCmd ) {
                // The "d" format writes the enum's numeric value rather than its name.
                this.UserId = id.ToString( "d" );
            } else {
                this.Id = id.ToString( "d" );
            }

            // Copies the collection so later changes to the caller's collection do not change the
            // command; a null collection throws here.
            this.Parameters = new XmlCommandParameter[parameters.Count];
            parameters.CopyTo( this.Parameters, 0 );
        }

        public static XmlCommand UserCommand( CommandId userId, XmlCommandParameter parameter ) {
            if ( parameter == null ) {
                throw new ArgumentNullException( "parameter" );
            }

            return new XmlCommand( userId, new XmlCommandParameter[] { parameter }, true );
        }

        public static XmlCommand UserCommand( CommandId userId ) {
            // A parameterless user command still gets a zero-length array, so an empty
            // <parameters/> element is written.
            return new XmlCommand( userId, new XmlCommandParameter[0], true );
        }

        public static XmlCommand InternalCommand( CommandId id, ICollection<XmlCommandParameter> parameters ) {
            if ( parameters == null ) {
                throw new ArgumentNullException( "parameters" );
            }
            return new XmlCommand( id, parameters, false );
        }
    }

    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    public class XmlCommandParameter
    {
        [XmlElement("data")]
        public data Data;

        [XmlAttribute("id", DataType = "integer")]
        public string Id;

        [XmlAttribute("name")]
        public string Name;

        [XmlAttribute("internalParm")]
        [System.ComponentModel.DefaultValue(false)]
        public bool internalParm;

        [XmlAttribute("n")]
        [System.ComponentModel.DefaultValue(false)]
        public bool ValueNotRequired;

        public XmlCommandParameter() { }

        public XmlCommandParameter( data dataValue ) {
            // Defaults the parameter id to "0" when none is given.
            this.Id = "0";
            this.Data = dataValue;
        }

        public XmlCommandParameter( data dataValue, string id ) {
            this.Id = id;
            this.Data = dataValue;
        }
    }
}
