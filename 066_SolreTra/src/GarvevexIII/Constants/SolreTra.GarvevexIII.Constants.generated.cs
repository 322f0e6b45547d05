/*
 * Holds shared enumerations for commands, statuses, categories, privileges, products and security
 * settings. Each one is pinned to an explicit underlying type. Every member has an explicit value,
 * so reordering lines changes nothing, but editing a value changes what a stored or exchanged
 * number means. Some enums give one value two names, and for those Enum.ToString on that value may
 * return either name.
 */
namespace SolreTra.GarvevexIII.Constants {
	public enum DDADiagnosticsCommands : ushort {
		UPDATE_PAGER_STATUS = 0x00A1,
		UPDATE_EMAIL_STATUS = 0x00A2,
	}

	/// <summary>
	/// Error is 0, so a default-initialized DownloadStatus reads as Error rather than OK.
	/// </summary>
	public enum DownloadStatus : int {
		Error = 0,
		OK = 1,
		RetrievingDeviceStatus = 2,
		DownloadInProgress = 3,
		ReadyForNextBlock = 4,
		TransferComplete = 5,
	}

	public enum EmailAuthenticationType : int {
		None = 0,
		SMTP = 1,
		POP_BEFORE_SMTP = 2,
	}

	/// <summary>
	/// Its only member is 0, while ProductId gives GarvevexGraphicsPackage the value 1, so a value
	/// cannot be cast between the two.
	/// </summary>
	public enum FileTransferPackageType : int {
		GarvevexGraphicsPackage = 0,
	}

	/// <summary>
	/// A zero value, such as a fresh field of this type, reads as CODE_DOWNLOAD_REQUIRED.
	/// </summary>
	public enum JalberioSystemStatus : ushort {
		CODE_DOWNLOAD_REQUIRED = 0x0000,
		CODE_DOWNLOAD_IN_PROGRESS = 0x0001,
		CLASS_CODE_DOWNLOAD_IN_PROGRESS = 0x0002,
		SUBCLASS_DOWNLOAD_IN_PROGRESS = 0x0003,
		INSTANCE_DOWNLOAD_IN_PROGRESS = 0x0004,
		STARTUP_IN_PROGRESS = 0x0005,
		JALBERIO_OPERATIONAL = 0x0006,
		SUBCLASS_UPLOAD_IN_PROGRESS = 0x0007,
		INSTANCE_UPLOAD_IN_PROGRESS = 0x0008,
		ONBOARD_UPLOAD_IN_PROGRESS = 0x0009,
		ONBOARD_DOWNLOAD_IN_PROGRESS = 0x000a,
		BOOT_CODE_DOWNLOAD_REQUIRED = 0x000b,
		STARTUP_CODE_DOWNLOAD_REQUIRED = 0x000c,
		BOOT_CODE_DOWNLOAD_IN_PROGRESS = 0x000d,
		STARTUP_CODE_DOWNLOAD_IN_PROGRESS = 0x000e,
		INSTANCES_DELETED = 0x000f,
		/// <summary>
		/// Alias of INSTANCES_DELETED with the same value 0x000f, so the two spellings compare
		/// equal.
		/// </summary>
		InstancesDeleted = INSTANCES_DELETED,
		DICTIONARY_DOWNLOAD_IN_PROGRESS = 0x0010,
		DICTIONARY_DOWNLOAD_REQUIRED = 0x0011,
		ARCHIVE_DATABASE_CRC_ERROR = 0x0012,
		DEVICE_RESET_NEEDED = 0x0013,
		DEVICE_COLD_RESET_NEEDED = 0x0014,
		PARTIAL_INSTANCE_LOAD_IN_PROGRESS = 0x0015,
		SECURITY_DATABASE_ARCHIVE_IN_PROGRESS = 0x0016,
		SECURITY_DATABASE_BACKUP_IN_PROGRESS = 0x0017,
		SECURITY_DATABASE_RESTORE_IN_PROGRESS = 0x0018,
		SECURITY_DATABASE_RESTORE_FAILED = 0x0019,
	}

	/// <summary>
	/// Backed by short; zero is Unspecified, the value a fresh field holds.
	/// </summary>
	public enum JsonBlobType : short {
		Unspecified = 0,
		Bindings = 1,
		Metadata = 2,
	}

	public enum NPT : ushort {
		AI = 0x0001,
		BI = 0x0002,
		AO = 0x0003,
		BO = 0x0004,
		ADF = 0x0005,
		ADI = 0x0006,
		BD = 0x0007,
		LRS = 0x0008,
		PMK = 0x0009,
		PMO = 0x000A,
		PML = 0x000B,
		PMA = 0x000C,
	}

	/// <summary>
	/// Standard categories run from 0 to 12 and custom ones from 100 to 249, and Hidden sits alone
	/// at 9999.
	/// </summary>
	public enum ObjectCategory : ushort {
		Hvac = 0,
		Fire = 1,
		Security = 2,
		Services = 3,
		Administrative = 4,
		General = 5,
		Lighting = 6,
		Refrigeration = 7,
		CriticalEnvironment = 8,
		AirQuality = 9,
		Power = 10,
		Energy = 11,
		System = 12,
		/// <summary>
		/// CustomN has the value N + 99, for example Custom1 = 100 and Custom150 = 249.
		/// </summary>
		Custom1 = 100,
		Custom2 = 101,
		Custom3 = 102,
		Custom4 = 103,
		Custom5 = 104,
		Custom6 = 105,
		Custom7 = 106,
		Custom8 = 107,
		Custom9 = 108,
		Custom10 = 109,
		Custom11 = 110,
		Custom12 = 111,
		Custom13 = 112,
		Custom14 = 113,
		Custom15 = 114,
		Custom16 = 115,
		Custom17 = 116,
		Custom18 = 117,
		Custom19 = 118,
		Custom20 = 119,
		Custom21 = 120,
		Custom22 = 121,
		Custom23 = 122,
		Custom24 = 123,
		Custom25 = 124,
		Custom26 = 125,
		Custom27 = 126,
		Custom28 = 127,
		Custom29 = 128,
		Custom30 = 129,
		Custom31 = 130,
		Custom32 = 131,
		Custom33 = 132,
		Custom34 = 133,
		Custom35 = 134,
		Custom36 = 135,
		Custom37 = 136,
		Custom38 = 137,
		Custom39 = 138,
		Custom40 = 139,
		Custom41 = 140,
		Custom42 = 141,
		Custom43 = 142,
		Custom44 = 143,
		Custom45 = 144,
		Custom46 = 145,
		Custom47 = 146,
		Custom48 = 147,
		Custom49 = 148,
		Custom50 = 149,
		Custom51 = 150,
		Custom52 = 151,
		Custom53 = 152,
		Custom54 = 153,
		Custom55 = 154,
		Custom56 = 155,
		Custom57 = 156,
		Custom58 = 157,
		Custom59 = 158,
		Custom60 = 159,
		Custom61 = 160,
		Custom62 = 161,
		Custom63 = 162,
		Custom64 = 163,
		Custom65 = 164,
		Custom66 = 165,
		Custom67 = 166,
		Custom68 = 167,
		Custom69 = 168,
		Custom70 = 169,
		Custom71 = 170,
		Custom72 = 171,
		Custom73 = 172,
		Custom74 = 173,
		Custom75 = 174,
		Custom76 = 175,
		Custom77 = 176,
		Custom78 = 177,
		Custom79 = 178,
		Custom80 = 179,
		Custom81 = 180,
		Custom82 = 181,
		Custom83 = 182,
		Custom84 = 183,
		Custom85 = 184,
		Custom86 = 185,
		Custom87 = 186,
		Custom88 = 187,
		Custom89 = 188,
		Custom90 = 189,
		Custom91 = 190,
		Custom92 = 191,
		Custom93 = 192,
		Custom94 = 193,
		Custom95 = 194,
		Custom96 = 195,
		Custom97 = 196,
		Custom98 = 197,
		Custom99 = 198,
		Custom100 = 199,
		Custom101 = 200,
		Custom102 = 201,
		Custom103 = 202,
		Custom104 = 203,
		Custom105 = 204,
		Custom106 = 205,
		Custom107 = 206,
		Custom108 = 207,
		Custom109 = 208,
		Custom110 = 209,
		Custom111 = 210,
		Custom112 = 211,
		Custom113 = 212,
		Custom114 = 213,
		Custom115 = 214,
		Custom116 = 215,
		Custom117 = 216,
		Custom118 = 217,
		Custom119 = 218,
		Custom120 = 219,
		Custom121 = 220,
		Custom122 = 221,
		Custom123 = 222,
		Custom124 = 223,
		Custom125 = 224,
		Custom126 = 225,
		Custom127 = 226,
		Custom128 = 227,
		Custom129 = 228,
		Custom130 = 229,
		Custom131 = 230,
		Custom132 = 231,
		Custom133 = 232,
		Custom134 = 233,
		Custom135 = 234,
		Custom136 = 235,
		Custom137 = 236,
		Custom138 = 237,
		Custom139 = 238,
		Custom140 = 239,
		Custom141 = 240,
		Custom142 = 241,
		Custom143 = 242,
		Custom144 = 243,
		Custom145 = 244,
		Custom146 = 245,
		Custom147 = 246,
		Custom148 = 247,
		Custom149 = 248,
		Custom150 = 249,
		Hidden = 9999,
		/// <summary>
		/// Shares the value 12 with System, the last standard member, so printing System may show
		/// this name.
		/// </summary>
		MAX_STANDARD_CATEGORY = 12,
		/// <summary>
		/// Shares the value 163 with Custom64, so either name can come back when that value is
		/// printed.
		/// </summary>
		HIDDEN_CATEGORY_OFFSET = 163,
	}

	/// <summary>
	/// Its only member is -1; any other int cast to this type is not a named member.
	/// </summary>
	public enum ObjectViewSecurity : int {
		DoNotApplySecurity = -1,
	}

	public enum PlatformType : ushort {
		MCE = 0,
		Other = 1,
		Server = 2,
	}

	/// <summary>
	/// Lacks the Flags attribute, so a combined value like Operate | View (0x102) prints as 258
	/// instead of member names.
	/// </summary>
	public enum Privileges : uint {
		None = 0,
		NoAccess = 0x00000001,
		Operate = 0x00000002,
		Intervene = 0x00000004,
		Supervise = 0x00000008,
		ManageEnergy = 0x00000010,
		ManageItemEvents = 0x00000020,
		ConfigureItems = 0x00000040,
		ModifyItems = 0x00000080,
		View = 0x00000100,
		Diagnostic = 0x00000200,
		AdvanceView = 0x00000400,
		/// <summary>
		/// Bits 0x800 to 0x8000 are unused here, and system-level privileges start at 0x00010000,
		/// whereas SystemAccessFlags puts ManageDevicesAndSites at 0x1.
		/// </summary>
		ManageDevicesAndSites = 0x00010000,
		ViewGarvevexStatus = 0x00020000,
		DiscardAcknowledgedEvents = 0x00040000,
		DiscardAllEvents = 0x00080000,
		SnoozeAllEvents = 0x00100000,
		ManageSystemLevelEvents = 0x00200000,
		ManageAuditHistory = 0x00400000,
		ClearAuditHistory = 0x00800000,
		SystemConfigTool = 0x01000000,
		ScheduleReports = 0x02000000,
	}

	/// <summary>
	/// XmlSerializer writes these members by name, so renaming one changes the XML it reads and
	/// writes.
	/// </summary>
	[System.Xml.Serialization.XmlTypeAttribute()]
	public enum ProductId : int {
		Garvevex = 0,
		GarvevexGraphicsPackage = 1,
	}

	public enum SecurityAccessType : int {
		Normal = 0,
		Lite = 1,
		Tenant = 2,
	}

	/// <summary>
	/// Backed by byte, with levels rising from Low at 0 to HighEncrypted at 3.
	/// </summary>
	public enum SecurityLevels : byte {
		Low = 0,
		Medium = 1,
		High = 2,
		HighEncrypted = 3,
	}

	public enum WebMethodCategoryAssociationTypes : uint {
		OnlyCategoryBased = 1,
		OnlySystemBased = 2,
		/// <summary>
		/// Both equals OnlyCategoryBased | OnlySystemBased, that is 1 | 2 = 3.
		/// </summary>
		Both = 3,
	}

	/// <summary>
	/// PrivateWebMethod is 0, the value of an unset field.
	/// </summary>
	public enum WebMethodTypes : uint {
		PrivateWebMethod = 0,
		PublicWebMethod = 1,
		BasicWebMethod = 2,
	}

}
