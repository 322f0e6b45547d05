/*
 * Declares P/Invoke entry points into a native license decode library, plus one entry point into a
 * separate wrapper library, and reads the file version of the native library. Several native
 * symbols are bound more than once, each time with a different managed structure type. The caller
 * picks the overload whose field layout matches the installed library, and RMSDKDecode makes that
 * choice from GetLibVersion. The integer handle that VLScgInitialize writes through its ref
 * parameter is the one the other handle-taking calls pass back.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using SentinelRMSDecode.Structs;

namespace SentinelRMSDecode.Interface
{
    public class LSDecodeAPI
    {
        /// <summary>
        /// Shared by every import below except VLScgDecodeLicenseB, and by GetLibVersion, so the
        /// version that is read and the code that is loaded name the same file.
        /// </summary>
        private const string LibraryName = "lsdcod64.dll";

        /// <summary>
        /// Bound to a different native file than LibraryName; here lic_string_length goes by value,
        /// whereas VLScgDecodeLicenseExt passes it by ref.
        /// </summary>
        [DllImport("WrapDotNet.dll", EntryPoint = "VLScgDecodeLicenseB", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseB(int iHandle,
                                  string AnyLicenseString,
                                  StringBuilder lic_string,
                                  int lic_string_length,
                                  ref CodeT codep);

        [DllImport(LibraryName, EntryPoint = "VLScgInitialize", CharSet = CharSet.Ansi)]
        public extern static uint VLScgInitialize(ref int iHandle);

        /// <summary>
        /// The three overloads bind one native symbol; the marshaler lays out codep according to
        /// the managed struct type chosen, so the overload decides which layout the native code
        /// writes into.
        /// </summary>
        [DllImport(LibraryName, EntryPoint = "VLScgReset", CharSet = CharSet.Ansi)]
        public extern static uint VLScgReset(int iHandle, ref CodeT codep);

        // Version 8.2
        [DllImport(LibraryName, EntryPoint = "VLScgReset", CharSet = CharSet.Ansi)]
        public extern static uint VLScgReset(int iHandle, ref CodeT823 codep);

        // Version 8.3.0
        [DllImport(LibraryName, EntryPoint = "VLScgReset", CharSet = CharSet.Ansi)]
        public extern static uint VLScgReset(int iHandle, ref CodeT830 codep);

        [DllImport(LibraryName, EntryPoint = "VLScgCleanup", CharSet = CharSet.Ansi)]
        public extern static uint VLScgCleanup(ref int iHandle);


        /// <summary>
        /// With CharSet.Ansi the StringBuilder is marshaled as a native character buffer sized by
        /// its capacity, and the length is passed by ref so the native side can write a value back.
        /// </summary>
        [DllImport(LibraryName, EntryPoint = "VLScgDecodeLicenseExt", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseExt(int iHandle,
            string AnyLicenseString,
            StringBuilder lic_string,
            ref int lic_string_length,
            ref CodeT codep);

        // Version 8.2.3
        [DllImport(LibraryName, EntryPoint = "VLScgDecodeLicenseExt", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseExt(int iHandle,
            string AnyLicenseString,
            StringBuilder lic_string,
            ref int lic_string_length,
            ref CodeT823 codep);

        // Version 8.3.0
        [DllImport(LibraryName, EntryPoint = "VLScgDecodeLicenseExt", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseExt(int iHandle,
            string AnyLicenseString,
            StringBuilder lic_string,
            ref int lic_string_length,
            ref CodeT830 codep);

        /// <summary>
        /// The buffer size is passed separately from the StringBuilder, so its capacity has to be
        /// at least size; GetErrorMsgString keeps both at 1024.
        /// </summary>
        [DllImport(LibraryName, EntryPoint = "VLScgGetErrorMessage", CharSet = CharSet.Ansi)]
        public extern static uint VLScgGetErrorMessage(int iHandle, StringBuilder MsgBuffer, int size);


        [DllImport(LibraryName, EntryPoint = "VLScgDecodeLicenseRevocationTicket", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseRevocationTicket(string license_revocation_ticket_buffer, int license_revocation_ticket_buffer_size, string secret_key, int secret_key_length, ref VLSrevocationTicketInfoT revocation_ticket);

        /// <summary>
        /// Takes the new ticket as raw bytes and returns two uint values through the last two ref
        /// parameters; RMSDKDecode calls it twice, feeding the size from the first call into the
        /// struct for the second.
        /// </summary>
        [DllImport(LibraryName, EntryPoint = "VLScgDecodeLicenseRevocationTicketExt", CharSet = CharSet.Ansi)]
        public extern static uint VLScgDecodeLicenseRevocationTicketExt(string license_revocation_ticket_buffer_old,
            int license_revocation_ticket_buffer_old_size, byte[] revocation_ticket_buffer,
             uint revocation_ticket_buffer_size, string secret_key, int secret_key_length,
            ref VLSrevocationTicketInfoT license_revocation_ticket_old,
            ref VRT_REVOKE_TICKET_INFO revocation_ticket,
            ref uint pulRevocation_ticket_size, ref uint unused);

        /// <summary>
        /// Reads the version resource of the file on disk; FileVersionInfo.GetVersionInfo throws
        /// FileNotFoundException when the file is absent, and RMSDKDecode calls this before
        /// entering its try blocks.
        /// </summary>
        public static FileVersionInfo GetLibVersion()
        {
            
            // Resolved against the application base directory, the first place the DLL search
            // order P/Invoke uses looks, so the version read matches the copy loaded from there.
            FileVersionInfo lib_info = FileVersionInfo.GetVersionInfo(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LibraryName));
            return lib_info;
        }

    }
}
