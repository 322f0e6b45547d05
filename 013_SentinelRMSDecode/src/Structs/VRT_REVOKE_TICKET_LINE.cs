/*
 * Defines the sequential interop layout of a revoke-ticket line record, plus a single-int wrapper,
 * so native memory can be marshalled into fields.
 */
using System;
using System.Runtime.InteropServices;

namespace SentinelRMSDecode.Structs
{
    [StructLayout(LayoutKind.Sequential, Pack = 8)]
    public struct VRT_REVOKE_TICKET_LINE
    {
        public uint struct_size;

        /// <summary>
        /// Inline 64-character buffer, so at most 63 characters plus the terminator survive
        /// marshalling.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string feature_name;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string feature_version;

        public IntPtr pucLicenseHash;
        public IntPtr pucLicenseLine;
        public uint ulLicenseLineLength;
        /// <summary>
        /// Under the default Ansi charset this marshals as one byte.
        /// </summary>
        public char ucOperation;
        public uint base_license_hard_limit;
        public uint number_licenses_revoked;
        public uint status;
        public IntPtr unused1;
        public uint unused2;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    public struct ptr
    {
        public int value;
    }
}
