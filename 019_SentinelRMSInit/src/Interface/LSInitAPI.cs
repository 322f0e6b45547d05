/*
 * Declares P/Invoke entry points into the native lsinit64.dll, marshaling strings as ANSI; each
 * returns the native uint status code.
 */
using System.Runtime.InteropServices;

namespace SentinelRMSInit.Interface
{
    class LSInitAPI
    {

        const string LibraryName = "lsinit64.dll";

        [DllImport(LibraryName, CharSet = CharSet.Ansi)]
        public static extern uint sntlInitStandaloneSystem(string GUID, string featN, string featV);

        [DllImport(LibraryName, CharSet = CharSet.Ansi)]
        public static extern uint sntlInitNetworkSystem();

    }
}
