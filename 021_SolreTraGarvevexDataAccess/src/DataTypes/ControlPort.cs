using System;
using System.Data;
using System.ComponentModel;

using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.GarvevexIII.Constants;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	/// <summary>
	/// Contains information about this control port.
	/// </summary>
	[Serializable]
	[XmlRoot("port")]
	[XmlType("port")]
	[GarvevexSerializableValue(new string[] { "port" })]
	public class ControlPort
	{
		#region Defaults
		// Sentinel defaults: 0xFFFF (65535) marks an unset type, id, state set, units or
		// precision, since 0 may be a real value.
		private const ushort DefaultStandardName = 0;
		private const bool DefaultIsDeleted = false;
		private const bool DefaultIsModified = false;
		private const bool DefaultIsNew = false;
		private const bool DefaultBacnetExposed = false;
		private const ushort DefaultType = 0xFFFF;
        private const ushort DefaultId = 0xFFFF;
        private const string DefaultLabel = "";
        private const ushort DefaultStatesSet = 0xFFFF;
        private const ushort DefaultUnits = 0xFFFF;
        private const ushort DefaultPrecision = 0xFFFF;
        private const float DefaultValueDefault = (float)0;
        private const string DefaultVersion = "1.0";
        public const string DefaultBacoid = "0:0";
        private const string DefaultStateTextValues = "";
        // State set substituted by the Type setter when an enum element is given a type while its
        // state set is still the 0xFFFF sentinel.
        private const ushort DefaultEnumElementSet = 647;
		#endregion

		#region Instance variables

		// Id carries no DefaultValue attribute, so it is always written as an XML attribute, even
		// when it is still 0xFFFF.
		private ushort id = DefaultId;

		private ushort type = DefaultType;
		private string reference = null;

		private string label = DefaultLabel;
		private ushort stdName = DefaultStandardName;

		private ushort statesSet = DefaultStatesSet;

		private bool isDeleted = DefaultIsDeleted;
		private bool isModified = DefaultIsModified;
		private bool isNew = DefaultIsNew;

		private bool bacnetExposed = DefaultBacnetExposed;

		private string version = DefaultVersion;
		// Starts as a default-constructed BACoid. BacOid replaces it with a new instance on each
		// set rather than changing it in place.
		private GarvevexBACoid bacoid = new GarvevexBACoid();

		#endregion

		#region Properties

		/// <summary>
		/// Reference name of a standard bindable port, if this is one.
		/// </summary>
		[Category("Naming")]
		[XmlAttribute("stdName")]
		[DefaultValue(DefaultStandardName)]
		public ushort StandardName
		{
			get { return this.stdName; }
			set { this.stdName = value; }
		}

		[XmlAttribute("bacnetExposed")]
		[DefaultValue(DefaultBacnetExposed)]
		public bool BacnetExposed
		{
			set { this.bacnetExposed = value; }
			get { return this.bacnetExposed; }
		}

		/// <summary>
		/// Determines whether this port is an enum type.
		/// </summary>
		[Category("Type System")]
		[XmlIgnore]
		public bool IsEnumElement
        {
            // Both the hidden and the visible enum struct element class ids count as enum ports.
            get { return (this.Type == (ushort)ClassId.HiddenEnumStructElement) || (this.Type == (ushort)ClassId.EnumStructElement); }
        }

		/// <summary>
		/// Determines whether this port is a boolean type.
		/// </summary>
		[Category("Type System")]
		[XmlIgnore]
		public bool IsBoolElement
        {
            get { return (this.Type == (ushort)ClassId.BoolElement) || (this.Type == (ushort)ClassId.BoolStructElement); }
		}

		/// <summary>
		/// Determines whether this port is an output type.
		/// </summary>
		[Category("Type System")]
		[XmlIgnore]
		public bool IsOutput
        {
            // Output is decided by class id alone: the struct element forms of unsigned, enum and
            // bool.
            get { return (this.Type == (ushort)ClassId.UnsignedStructElement) || (this.Type == (ushort)ClassId.EnumStructElement) || (this.Type == (ushort)ClassId.BoolStructElement); }
		}

		[Category("Identity")]
		[XmlAttribute("portId")]
		public ushort Id
		{
			get { return this.id; }
            set { this.id = value; }
		}

		[Category("Type System")]
		[XmlAttribute("classId")]
		public ushort Type
        {
            get { return type; }
            // A state set that was already given is kept. Only the sentinel is replaced, so
            // calling StatesSet after Type still overrides the default.
            set { type = value; if (this.IsEnumElement && this.statesSet == DefaultStatesSet) this.statesSet = DefaultEnumElementSet; }
        }

		/// <summary>
		/// Text label of the port.
		/// </summary>
		[Category("Naming")]
		[XmlAttribute("portLabel")]
		[DefaultValue(DefaultLabel)]
		public string Label
		{
			get { return this.label; }
			set { this.label = value; }
		}

		/// <summary>
		/// Type System tab property page ID of an enumeration/boolean state set.
		/// </summary>
		[Category("Type System")]
		[XmlAttribute("enumSetId")]
		[DefaultValue(DefaultStatesSet)]
		public ushort StatesSet
		{
			get { return this.statesSet; }
			set { this.statesSet = value; }
		}

		/// <summary>
		/// Boolean flag set by client when this port is deleted.
		/// </summary>
		[Category("Save Flags")]
		[XmlAttribute("deletePort")]
		[DefaultValue(DefaultIsDeleted)]
		public bool IsDeleted
		{
			get { return this.isDeleted; }
			set { this.isDeleted = value; }
		}

		/// <summary>
		/// Boolean flag set by client when this port is modified.
		/// </summary>
		[Category("Save Flags")]
		[XmlAttribute("modifiedPort")]
		[DefaultValue(DefaultIsModified)]
		public bool IsModified
		{
			get { return this.isModified; }
			set { this.isModified = value; }
		}

		/// <summary>
		/// Boolean flag set by client when this port is new.
		/// </summary>
		[Category("Save Flags")]
		[XmlAttribute("newPort")]
		[DefaultValue(DefaultIsNew)]
		public bool IsNew
		{
			get { return this.isNew; }
			set { this.isNew = value; }
		}

		[XmlAttribute("reference")]
        [DefaultValue((string)null)]
		public string Reference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		[XmlAttribute("version")]
		[DefaultValue(DefaultVersion)]
		public string Version
		{
			get { return this.version; }
			set { this.version = value; }
		}

		[XmlAttribute("bacoid")]
        [DefaultValue(DefaultBacoid)]
        public string BacOid
        {
            // Round-trips through GarvevexBACoid parsing and formatting. The DefaultValue "0:0"
            // only suppresses the attribute when ToString gives exactly that text.
            get { return this.bacoid.ToString(); }
            set { this.bacoid = new GarvevexBACoid(value); }
        }

        public GarvevexBACoid GarvevexBacoid
        {
            get { return this.bacoid; }
        }

        public ObjectInstance ElementObject
        {
            get
            {
                // A new ObjectInstance is built on each get, from Reference, Type and Version, so
                // changes to the result do not flow back into the port.
                ObjectInstance element = new ObjectInstance(this.Reference, this.Type, this.Version, null);
                
                return element;
            }
        }
		#endregion

		#region Constructor(s)

		/// <summary>
		/// No-arg constructor required by the XmlSerializer. Assigned with all 
		/// the default values.
		/// </summary>
		public ControlPort()
		{
		}

		/// <summary>
		/// Constructor assigned with the given values.
		/// </summary>
		/// <param name="id">The method id for this port.</param>
		/// <param name="type">The class type for this port.</param>
		public ControlPort(ushort id, ushort type)
		{
			this.Id   = id;
			// Type is set after Id through the property, so an enum type can pull in the default
			// state set.
			this.Type = type;
		}

		/// <summary>
		/// Constructor assigned with the given values.
		/// </summary>
		/// <param name="id">The method id for this port.</param>
		/// <param name="type">The class type for this port.</param>
		/// <param name="statesSet">For enum types, there can be a set of 
		/// states. This parameter is the title of the state set, as defined 
		/// in graphdata2.cdf. Only used for enum class types.</param>
		public ControlPort(ushort id, ushort type, ushort statesSet)
		{
			this.Id        = id;
			this.Type      = type;
			// StatesSet is set after Type so the caller's value overrides the enum default that
			// the Type setter may assign.
			this.StatesSet = statesSet;
		}

		/// <summary>
		/// Constructor assigned with the given values.
		/// </summary>
		/// <param name="id">The method id for this port.</param>
		/// <param name="type">The class type for this port.</param>
		/// <param name="label">A label to aid technicians in calibrating this 
		/// port. WARNING: If deserialized in an older version of JALBERIO.Tools.CCT.Shared, 
		/// this value may be truncated to length 16.</param>
		public ControlPort(ushort id, ushort type, string label)
		{
			this.Id    = id;
			this.Type  = type;
			this.Label = label;
		}

		/// <summary>
		/// Constructor assigned with the given values.
		/// </summary>
		/// <param name="id">The method id for this port.</param>
		/// <param name="type">The class type for this port.</param>
		/// <param name="label">A label to aid technicians in calibrating this 
		/// port. WARNING: If deserialized in an older version of JALBERIO.Tools.CCT.Shared, 
		/// this value may be truncated to length 16.</param>
		/// <param name="statesSet">For enum types, there can be a set of 
		/// states. This parameter is the title of the state set, as defined 
		/// in graphdata2.cdf. Only used for enum class types.</param>
		public ControlPort(ushort id, ushort type, string label, ushort statesSet)
		{
			this.Id        = id;
			this.Type      = type;
			// Same order as above: the explicit state set wins over the enum default.
			this.StatesSet = statesSet;
			this.Label     = label;
		}

		// Writes the fields directly and skips the Type setter, so no enum state-set default is
		// applied here. The id and label keep their defaults.
		internal ControlPort(string reference, string version, ushort type, bool bacnetExposed, 
							ushort statesSet, string bacoid)
		{
			this.reference = reference;
			this.version = version;
			this.type = type;
			this.bacnetExposed = bacnetExposed;
			this.statesSet = statesSet;
			this.bacoid = new GarvevexBACoid(bacoid);
		}
		#endregion

		#region Methods

		// For a BACnet-exposed port, returns the state texts of its state set from the database,
		// in row order. Otherwise it returns an empty list.
		internal GarvevexListOf ValidateEnumModification(FdbStoredProcWrapper fdb)
		{
			GarvevexListOf elementStates;
			if (this.BacnetExposed)
			{
				// Uses only Tables[0] of the result. Each of its rows must have a "Text" column.
				System.Data.DataSet result = fdb.FDBGetEnumValues(this.StatesSet, -1, "" );

				elementStates = new GarvevexListOf(result.Tables[0].Rows.Count);

				foreach (DataRow row in result.Tables[0].Rows)
				{
					elementStates.Add(row["Text"].ToString());
				}

			}
			else
			{
				elementStates = new GarvevexListOf(0);
			}

			return elementStates;
		}
		#endregion
	}
}
