using System;


namespace SolreTra.Garvevex.DataAccess.LocalRequests
{

	/// <summary>
	/// Caf Fix flags 
	/// </summary>
	[Flags]
	public enum CafFixes
	{
		/// <summary>
		/// None of the fixes apply to caffile
		/// </summary>
		None = 0x00,

		/// <summary>
		/// Null Flag Fixes
		/// </summary>
		NullFlag = 0x01,

		/// <summary>
		/// Calendar Version 
		/// </summary>
		CalendarVersion = 0x02,

		/// <summary>
		/// Data Type Fixes
		/// </summary>
		DataTypeFixes = 0x04,

		/// <summary>
		/// Peer References
		/// </summary>
		PeerReferences = 0x08,

		/// <summary>
		/// 10.1 specific fix
		/// </summary>
		Version_10_1 = 0x10,

		/// <summary>
		/// Connections
		/// </summary>
		Connections = 0x20,

		/// <summary>
		/// Mismatched BACOIDs
		/// </summary>
		MismatchedBACOIds = 0x40,

		/// <summary>
		/// Ghost Blocks
		/// </summary>
		GhostBlocks = 0x80

	}
}
