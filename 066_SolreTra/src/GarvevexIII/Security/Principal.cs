/*
 * Defines two bit-flag sets of access rights, one for per-item rights and one for system-level
 * rights. Both use the same eleven bits, from 0x800 to 0x200000, under the same names. Those
 * shared bits therefore mean the same action in either enum.
 */
using System;

namespace SolreTra.GarvevexIII.Security
{
	#region Standard Access Flags

	/// <summary>
	/// The low bits match Privileges one for one, so View is 0x100 in both; Flags makes Operate |
	/// View print as "Operate, View".
	/// </summary>
	[Flags]
	public enum StandardAccessFlags
	{
		NoAccess			= 0x00000001,
		Operate				= 0x00000002,
		Intervene			= 0x00000004,
		Supervise			= 0x00000008,
		ManageEnergy		= 0x00000010,
		ManageItemEvents	= 0x00000020,
		ConfigureItems		= 0x00000040,
		ModifyItems			= 0x00000080, 
		View                = 0x00000100,
		Diagnostic          = 0x00000200,
		AdvancedView        = 0x00000400,

		// The eleven positions of a PermissionSet's access string (067).
		Create              = 0x00000800,
		Delete              = 0x00001000,
		Write               = 0x00002000,
		GrantAccess         = 0x00004000,
		Browse              = 0x00008000,
		Monitor             = 0x00010000,
		Adjust              = 0x00020000,
		Enable              = 0x00040000,
		Execute             = 0x00080000,
		Acknowledge         = 0x00100000,
		SecureAttributes    = 0x00200000
	}
	#endregion

	#region System Access Flags
	/// <summary>
	/// Its low bits do not match Privileges: ManageDevicesAndSites is 0x1 here but 0x00010000
	/// there, so values need mapping rather than a cast.
	/// </summary>
	[Flags]
	public enum SystemAccessFlags
	{
		ManageDevicesAndSites			= 0x00000001, 
		ViewGarvevexStatus				= 0x00000002, 
		DiscardAcknowledgedEvents		= 0x00000004, 
		DiscardAllEvents				= 0x00000008, 
		SnoozeAllEvents					= 0x00000010, 
		ManageSystemLevelEvents			= 0x00000020, 
		ManageAuditHistory				= 0x00000040,
		ClearAuditHistory				= 0x00000080,
		SystemConfigurationTool			= 0x00000100,
		ScheduleReports					= 0x00000200,
		/// <summary>
		/// The highest system bit, 0x400, sits just below the shared bits that start at 0x800.
		/// </summary>
		MARSReportAccess				= 0x00000400,

		// The eleven positions of a PermissionSet's access string (067).
		Create							= 0x00000800,
		Delete							= 0x00001000,
		Write							= 0x00002000,
		GrantAccess						= 0x00004000,
		Browse							= 0x00008000,
		Monitor							= 0x00010000,
		Adjust							= 0x00020000,
		Enable							= 0x00040000,
		Execute							= 0x00080000,
		Acknowledge						= 0x00100000,
		SecureAttributes				= 0x00200000
	}
	#endregion

}
