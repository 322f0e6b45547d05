/*
 * Numbers the controller types as 16-bit codes from 0x0001 to 0x000E, closing with a marker
 * member.
 */
using System;

namespace SolreTra.GarvevexIII.Constants
{
	/// <summary>
	/// Enum for the MCS Controller type.
	/// </summary>
    public enum ControllerType : ushort
    {
        AHU_CNTL = 0x0001,
        VAV_CNTL = 0x0002,
        UNT_CNTL = 0x0003,
        PHX_CNTL = 0x0004,
        VND_CNTL = 0x0005,
        MIG_CNTL = 0x0006,
        VMA_CNTL = 0x0007,
        DX_CNTL = 0x0008,
        TC_CNTL = 0x0009,
        XTM_CNTL = 0x000A,
        LCP_CNTL = 0x000B,
        ILC_CNTL = 0x000C,
        IFC_CNTL = 0x000D,
        MUI_CNTL = 0x000E,
        /// <summary>
        /// Gets 0x000F, because numbering starts at 1; that is one above the fourteen types listed.
        /// </summary>
        NO_OF_CONTROLLER_TYPE_ENUMS
    }       
}
