using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    /// <summary>
    /// Provides a wrapper around the P/Invoke methods found in the BACnetIP DLL for
    /// the Garvevex Communication Engine
    /// </summary>
    public class MceNativeMethods : IDisposable, IMceNativeMethods
    {
        /// <summary>
        /// The File name of the BACnet IP DLL
        /// </summary>
        public const String BACnetMceDllName = "SolreTra.Garvevex.Communication.BACnetIP";

        #region P/Invoke declarations
        /// <summary>
        /// Loads the DLL to make it available for use
        /// </summary>
        [DllImport("Kernel32", SetLastError = true)]
        private static extern IntPtr LoadLibrary(String path);

        /// <summary>
        /// Unloads the DLL to free memory when it is no longer needed
        /// </summary>
        [DllImport("Kernel32", SetLastError = true)]
        private static extern Boolean FreeLibrary(IntPtr handle);

        /// <summary>
        /// Used to obtain a pointer to an exported method within the DLL
        /// </summary>
        [DllImport("Kernel32", SetLastError = true)]
        private static extern IntPtr GetProcAddress(IntPtr handle, String name);
        #endregion //P/Invoke declarations

        #region Constructor and destructor
        /// <summary>
        /// Constructs a new instance of the Class
        /// </summary>
        /// <exception cref="ExternalException">Thrown if the DLL does not contain all required exports.</exception>
        public MceNativeMethods()
            : this(BACnetMceDllName)
        {
        }

        /// <summary>
        /// Constructs a new instance of the Class
        /// </summary>
        /// <param name="dllName">The name of the dll to load; used primarily for testing.</param>
        /// <exception cref="PlatformNotSupportedException">Thrown when running on a non-Windows OS.</exception>
        /// <exception cref="ExternalException">Thrown if the DLL does not contain all required exports.</exception>
        public MceNativeMethods(String dllName)
        {
            // Checked before anything else because LoadLibrary and GetProcAddress come from
            // Kernel32, which exists only on Windows.
            if (!RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                throw new PlatformNotSupportedException("MceNativeMethods is only available on Windows");
            }

            // ".dll" is appended here, so callers pass a bare name; the default resolves to
            // "SolreTra.Garvevex.Communication.BACnetIP.dll" through the normal Windows library
            // search.
            DllName = dllName;
            string dllFileName = DllName + ".dll";
            DllPointer = Load(dllFileName);
            try
            {
                // Each export name must match exactly. The first missing one throws, and the catch
                // below frees the library, because a constructor that throws never reaches
                // Dispose.
                fnCCTMCEStartup = Marshal.GetDelegateForFunctionPointer<MceStartupDelegate>(GetExport(DllPointer, "fnCCTMCEStartup"));
                fnMCEShutdown = Marshal.GetDelegateForFunctionPointer<MceShutdownDelegate>(GetExport(DllPointer, "fnMCEShutdown"));
                fnReadAttributes = Marshal.GetDelegateForFunctionPointer<MceReadDelegate>(GetExport(DllPointer, "fnReadAttributes"));
                fnWriteAttributes = Marshal.GetDelegateForFunctionPointer<MceWriteDelegate>(GetExport(DllPointer, "fnWriteAttributes"));
                fnSendCommandnew = Marshal.GetDelegateForFunctionPointer<MceCommandDelegate>(GetExport(DllPointer, "fnSendCommandnew"));
            }
            catch
            {
                Unload();
                throw;
            }
        }
        #endregion

        #region P/Invoke Function Delegates
        /// <summary>
        /// Represents the function signature for `fnSendCommandnew`.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int MceCommandDelegate(IntPtr commandXml, byte useDictionary, IntPtr reference, out IntPtr outXml);

        /// <summary>
        /// Represents the function signature for `fnReadAttributes`
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int MceReadDelegate(IntPtr itemsXml, out IntPtr outXml);

        /// <summary>
        /// Represents the function signature for `fnMCEShutdown`
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int MceShutdownDelegate();

        /// <summary>
        /// Represents the function signature for `fnCCTMCEStartup`.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int MceStartupDelegate(IntPtr apiPath, IntPtr ptrNewArchiveFilenameAndPath, UInt16 productType);

        /// <summary>
        /// Represents the function signature for `fnWriteAttributes`
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate int MceWriteDelegate(IntPtr propertiesXml, out IntPtr outXml);
        #endregion //P/Invoke Function Delegates

        #region Member variables
        private MceStartupDelegate fnCCTMCEStartup;
        private MceShutdownDelegate fnMCEShutdown;
        private MceReadDelegate fnReadAttributes;
        private MceCommandDelegate fnSendCommandnew;
        private MceWriteDelegate fnWriteAttributes;
        private IntPtr DllPointer;
        private bool disposedValue;
        #endregion

        #region Public Properties
        /// <summary>
        /// Provides the name of the DLL being used
        /// </summary>
        public String DllName { get; }       
        #endregion

        #region API Surface
        public Int32 MceStartup(UInt16 productType)
        {
            ThrowIfUnloaded();
            // Passes the directory of this managed assembly, not the directory the native library
            // was loaded from.
            String path = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            IntPtr dllPath = Marshal.StringToHGlobalUni(path);
            try
            {
                // A null pointer is passed for the second argument. The engine's status code is
                // returned unchanged rather than being turned into an exception.
                return fnCCTMCEStartup(dllPath, IntPtr.Zero, productType);
            }
            finally
            {
                // The UTF-16 buffer is released as soon as the call returns, so it is only valid
                // for the duration of the call.
                Marshal.FreeHGlobal(dllPath);
            }
        }

        public Int32 MceShutdown()
        {
            ThrowIfUnloaded();
            return fnMCEShutdown();
        }

        public String ReadAttributes(String inputXml)
        {
            ThrowIfUnloaded();
            IntPtr input = Marshal.StringToHGlobalUni(inputXml);
            try
            {
                IntPtr output;
                // HandleResult frees the returned BSTR even when it throws, so the output pointer
                // must not be used after this line.
                return HandleResult(fnReadAttributes(input, out output), output);
            }
            finally
            {
                Marshal.FreeHGlobal(input);
            }
        }

        public String WriteAttributes(String inputXml)
        {
            ThrowIfUnloaded();
            IntPtr input = Marshal.StringToHGlobalUni(inputXml);
            try
            {
                IntPtr output;
                return HandleResult(fnWriteAttributes(input, out output), output);
            }
            finally
            {
                Marshal.FreeHGlobal(input);
            }
        }

        public String SendCommand(String reference, String inputXml)
        {
            ThrowIfUnloaded();
            IntPtr input = Marshal.StringToHGlobalUni(inputXml);
            // The public order is (reference, inputXml), but the native signature takes the
            // command XML first and the reference third.
            IntPtr referencePtr = Marshal.StringToHGlobalUni(reference);

            try
            {
                IntPtr output;
                // The byte flag is always passed as 0.
                return HandleResult(fnSendCommandnew(input, 0, referencePtr, out output), output);
            }
            finally
            {
                Marshal.FreeHGlobal(input);
                Marshal.FreeHGlobal(referencePtr);
            }
        }
        #endregion //API Surface

        #region Helper Methods
        /// <summary>
        /// Loads the DLL based on the provided path
        /// </summary>
        /// <exception cref="ExternalException">Thrown if the DLL failed to load for some reason.</exception>
        private static IntPtr Load(String path)
        {
            IntPtr result = LoadLibrary(path);
            if (result == IntPtr.Zero)
            {
                // Relies on SetLastError = true on the import, so the Win32 error from LoadLibrary
                // is still available here.
                Marshal.ThrowExceptionForHR(Marshal.GetHRForLastWin32Error());
            }
            return result;
        }

        /// <summary>
        /// Unloads the given DLL handle
        /// </summary>
        private static void Free(IntPtr handle)
        {
            if (!FreeLibrary(handle))
            {
                throw new Win32Exception(Marshal.GetLastWin32Error());
            }
        }

        /// <summary>
        /// Given the HRESULT return code from a function, throws an appropriate exception
        /// when needed. Returns the string value of the BSTR output pointer otherwise.
        /// </summary>
        /// <exception cref="Exception">Exception provided by the provider call, if any.</exception>
        private String HandleResult(int hresult, IntPtr output)
        {
            try
            {
                // Only negative HRESULTs throw. Zero and positive success codes fall through and
                // return the reply text.
                Marshal.ThrowExceptionForHR(hresult);
                // A null output pointer yields a null string.
                return Marshal.PtrToStringUni(output);
            }
            finally
            {
                //Bstrs need to be freed.
                Marshal.FreeBSTR(output);
            }
        }

        /// <summary>
        /// Retrievs the exported entry point from the dll pointer
        /// </summary>
        /// <exception cref="ExternalException">Thrown if the export was not successfully retrieved.</exception>
        private static IntPtr GetExport(IntPtr handle, String name)
        {
            IntPtr result = GetProcAddress(handle, name);
            if (result == IntPtr.Zero)
            {
                // GetProcAddress also sets the last error, so the HRESULT reflects why the lookup
                // failed.
                Marshal.ThrowExceptionForHR(Marshal.GetHRForLastWin32Error());
            }
            return result;
        }

        /// <summary>
        /// Unloads the given MCE dll and resets the dll handle.
        /// </summary>
        private void Unload()
        {
            Free(DllPointer);
            // Zero is the single "not loaded" state; ThrowIfUnloaded and Dispose both test for it.
            DllPointer = IntPtr.Zero;
        }

        /// <summary>
        /// Throws an ObjectDisposed exception if the dll is not loaded.
        /// </summary>
        /// <exception cref="ObjectDisposedException">Thrown if the DLL pointer is null.</exception>
        private void ThrowIfUnloaded()
        {
            if(DllPointer == IntPtr.Zero)
            {
                throw new ObjectDisposedException(nameof(MceNativeMethods));
            }
        }
        #endregion //Helper Methods

        #region IDisposable Support

        /// <summary>
        /// Unloads the DLL
        /// </summary>
        protected void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                // The engine is shut down before the library is freed, because the shutdown
                // delegate points into that library.
                if (DllPointer != IntPtr.Zero)
                {
                    MceShutdown();
                    Unload();
                }

                // Set only after cleanup, so a second Dispose call does nothing.
                disposedValue = true;
            }
        }

        /// <summary>
        /// Finalizer
        /// </summary>
        ~MceNativeMethods()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(false);
        }

        public void Dispose()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
            // The library is already unloaded, so the finalizer has nothing left to release.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
