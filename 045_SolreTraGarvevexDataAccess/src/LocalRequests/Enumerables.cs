using System;

using SolreTra.Garvevex.DataAccess.FunctionSpecification;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// The type of object that must be cloned or transferred
    /// </summary>
    public enum CloneType
    {
        /// <summary>
        /// 1
        /// </summary>
        PassBACoid = 1,
        /// <summary>
        /// 2
        /// </summary>
        PassBACoidAndRef = 2,
        /// <summary>
        /// 3
        /// </summary>
        PassNone = 3,
        /// <summary>
        /// 4
        /// </summary>
        PassRef = 4
    }

    /// <summary>
    /// Values for the type parameter in FDBGetVersion
    /// </summary>
    public enum FdbVersionType
    {
        /// <summary>
        /// To get the Database metadata version
        /// </summary>
        METADATA_VERSION,
        /// <summary>
        /// To get the ACS version
        /// </summary>
        ACS_VERSION,
        /// <summary>
        /// To get the DMCS version
        /// </summary>
        DMCS_VERSION,
        /// <summary>
        /// To get the Schema version
        /// </summary>
        SCHEMA_VERSION
    }

	/// <summary>
	/// Describes the one or more fixes that can be applied to CAFs.
	/// </summary>
	[Flags]
	public enum CafFixes
	{
		/// <summary>
		/// Represents no fixes.
		/// </summary>
		None = 0x00000000,
		/// <summary>
		/// Need to add nil flags as necessary.
		/// </summary>
		NullFlag = 0x00000001,
		/// <summary>
		/// Need to fix the calendar version number.
		/// </summary>
		CalendarVersion = 0x00000002,
        /// <summary>
        /// Apply SCEE-26309 data type fixes
        /// </summary>
        DataTypeFixes = 0x00000004,
        /// <summary>
        /// Apply databasePeerReference fixes.
        /// </summary>
        PeerReferences = 0x00000008,
        /// <summary>
        /// Apply Version_10_1 fixes.
        /// </summary>
        Version_10_1 = 0x00000010,
		/// <summary>
		/// Update connections to match signal lists.
		/// </summary>
		Connections = 0x00000020,
		/// <summary>
		/// Fix mismatch of BACOIds if they do not match.
		/// </summary>
		MismatchedBACOIds = 0x00000040,
		/// <summary>
		/// Remove ghost blocks that should not be in the database.
		/// </summary>
		GhostBlocks = 0x00000080,
	}

}
