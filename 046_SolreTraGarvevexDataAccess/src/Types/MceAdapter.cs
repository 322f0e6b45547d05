/*
 * Runs a message conversion engine behind IServiceAdapter, either as a native DLL reached through
 * function pointers or as a managed object found by reflection when the Windows loader is missing.
 * Start must run first: it picks the path, resolves the exports or creates the object, calls the
 * startup function and sets isStarted, which each read, write and command checks. The managed
 * field decides the path on every call. Both paths send serialized XML in and get XML back with an
 * HRESULT that becomes an exception on failure. Stop shuts the engine down and clears the state so
 * Start can run again.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.Types
{
    /// <summary>
    /// Base of the adapters to a native MCE (message conversion engine) library: loads the DLL from
    /// the assembly path, takes its exports and calls them with XML in and out. Where no Windows
    /// loader is at hand the managed library of the same class name (assembly NativeMce) is used.
    /// </summary>
    internal abstract class MceAdapter : IServiceAdapter
    {
        /// <summary>
        /// These names serve twice: as export names looked up in the native DLL and as method names
        /// looked up on the managed object.
        /// </summary>
        private const string StartFunctionName = "fnCCTMCEStartup";
        private const string ReadFunctionName = "fnReadAttributes";
        private const string WriteFunctionName = "fnWriteAttributes";
        private const string SendCmdFunctionName = "fnSendCommandnew";
        private const string StopFunctionName = "fnMCEShutdown";
        private const string ManagedAssemblyName = "NativeMce";

        /// <summary>
        /// Zero means no native library is loaded; Stop resets it to zero after FreeLibrary.
        /// </summary>
        private IntPtr dll = IntPtr.Zero;
        private IntPtr startFunctionPtr, readFunctionPtr, writeFunctionPtr, sendCmdFunctionPtr, stopFunctionPtr;
        /// <summary>
        /// When non-null, every call goes to this object through reflection instead of the native
        /// function pointers.
        /// </summary>
        private object managed;
        /// <summary>
        /// Set only by Started after a zero startup result and cleared first in Stop. It is read
        /// under the lock in Start, Stop and SendCommand.
        /// </summary>
        private bool isStarted;

        /// <summary>
        /// File name of the native library, combined with the configured assembly path.
        /// </summary>
        protected abstract string DllName { get; }

        /// <summary>
        /// Names the managed type to create from the NativeMce assembly and serves as the trace
        /// category and the not-started message.
        /// </summary>
        protected abstract string ClassName { get; }

        protected abstract string FriendlyName { get; }

        /// <summary>
        /// SetLastError lets Start report the loader's error code through Marshal.GetLastWin32Error
        /// when the handle comes back zero.
        /// </summary>
        [DllImport("Kernel32.dll", SetLastError = true)]
        private static extern IntPtr LoadLibrary(string path);

        [DllImport("Kernel32.dll")]
        private static extern IntPtr GetProcAddress(IntPtr lib, string funcName);

        [DllImport("Kernel32.dll", SetLastError = true)]
        private static extern bool FreeLibrary(IntPtr lib);

        /// <summary>
        /// Each of these declarations binds to CallWindowProc, which calls the function pointer
        /// passed first with the arguments that follow. One declaration is needed per argument
        /// layout.
        /// </summary>
        [DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
        private static extern int fnCCTMCEStartup(IntPtr funcPtr, string appsDLLPath, string moiPath, ushort productType);

        [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
        private static extern int fnMCEShutdown(IntPtr funcPtr);

        [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
        private static extern int fnReadAttributes(IntPtr funcPtr, string inXml, out IntPtr outXML);

        [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
        private static extern int fnWriteAttributes(IntPtr funcPtr, string inXml, out IntPtr outXML);

        [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
        private static extern int fnSendCommandnew(IntPtr funcPtr, string inXML, bool useDictionary, string reference, out IntPtr outXML);

        /// <summary>Loads and starts the MCE once.</summary>
        internal void Start()
        {
            lock (this)
            {
                // A second Start is a no-op, so callers may call it more than once.
                if (isStarted)
                    return;
                // GetFullPath resolves a relative configured path against the current directory
                // before it is handed to the engine.
                string assemblyPath = Path.GetFullPath(CCTConfiguration.AssemblyPath);
                string dllPath = Path.Combine(assemblyPath, DllName);
                int ret;
                try
                {
                    dll = LoadLibrary(dllPath);
                }
                catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
                {
                    // No Windows loader (Mono on Linux): the managed MCE of the same class name.
                    managed = Activator.CreateInstance(Array.Find(Assembly.Load(ManagedAssemblyName).GetExportedTypes(), t => t.Name == ClassName));
                    // Starts the managed engine with the same arguments as the native path: the
                    // assembly path, an empty second path and product type 0. Element 0 of Call's
                    // result is the startup return code.
                    ret = (int)Call(StartFunctionName, assemblyPath, string.Empty, (ushort)0)[0];
                    Started(ret);
                    return;
                }
                if (dll == IntPtr.Zero)
                {
                    Trace.WriteLine(TraceLevel.Warning, string.Format("Unable to perform LoadLibrary on {0}: {1}", dllPath, Marshal.GetLastWin32Error()), ClassName, "Start");
                    throw new ApplicationException("Error starting " + FriendlyName + ": unable to load " + dllPath);
                }
                // All five exports are resolved before startup, so a missing function fails Start
                // before the engine runs.
                startFunctionPtr = Export(StartFunctionName);
                readFunctionPtr = Export(ReadFunctionName);
                writeFunctionPtr = Export(WriteFunctionName);
                sendCmdFunctionPtr = Export(SendCmdFunctionName);
                stopFunctionPtr = Export(StopFunctionName);
                ret = fnCCTMCEStartup(startFunctionPtr, assemblyPath, string.Empty, 0);
                Started(ret);
            }
        }

        /// <summary>Shuts the MCE down and frees it.</summary>
        internal void Stop()
        {
            lock (this)
            {
                if (!isStarted)
                    return;
                isStarted = false;
                // The managed engine only needs its shutdown call. There is no library handle to
                // free.
                if (managed != null)
                {
                    Call(StopFunctionName);
                    managed = null;
                    return;
                }
                fnMCEShutdown(stopFunctionPtr);
                FreeLibrary(dll);
                dll = IntPtr.Zero;
            }
        }

        private void Started(int ret)
        {
            // Zero is success. Any other value throws and leaves isStarted false, so later calls
            // fail in CheckStarted.
            if (ret != 0)
                throw new ApplicationException("Error starting " + FriendlyName + ": " + StartFunctionName + " returned " + ret);
            isStarted = true;
        }

        private IntPtr Export(string name)
        {
            IntPtr ptr = GetProcAddress(dll, name);
            if (ptr == IntPtr.Zero)
                throw new ApplicationException("Error starting " + FriendlyName + ": Unable to get a function pointer to " + name);
            return ptr;
        }

        /// <summary>Calls a function of the managed MCE; answers its return value and then its out values.</summary>
        private object[] Call(string name, params object[] args)
        {
            MethodInfo method = managed.GetType().GetMethod(name);
            // Sized to the method's full parameter count; the trailing slots stay null for out
            // parameters that MethodInfo.Invoke fills in.
            var all = new object[method.GetParameters().Length];
            Array.Copy(args, all, args.Length);
            int ret = (int)method.Invoke(managed, all);
            // Returns the return code followed by the values written into the slots past the
            // caller's arguments. Example: a read with one argument and one out parameter gives
            // all of length 2 and result [ret, outXml].
            var result = new object[all.Length - args.Length + 1];
            result[0] = ret;
            Array.Copy(all, args.Length, result, 1, all.Length - args.Length);
            return result;
        }

        private string Exchange(string name, int ret, IntPtr ptr)
        {
            // The text is copied and its BSTR freed before the HRESULT check, so the buffer is
            // released even when the call failed. ThrowExceptionForHR throws only for failure
            // codes.
            string outXml = Marshal.PtrToStringAuto(ptr);
            Marshal.FreeBSTR(ptr);
            Marshal.ThrowExceptionForHR(ret);
            return outXml;
        }

        private void CheckStarted()
        {
            if (!isStarted)
                throw new ApplicationException(ClassName + " Not Started");
        }

        public UnprocessedXml ReadAttributes(GarvevexItems items)
        {
            CheckStarted();
            string inXml = items.Serialize();
            if (managed != null)
            {
                // r[0] is the HRESULT and r[1] the XML that came back through the out parameter.
                object[] r = Call(ReadFunctionName, inXml);
                Marshal.ThrowExceptionForHR((int)r[0]);
                return new UnprocessedXml((string)r[1]);
            }
            IntPtr ptr;
            int ret = fnReadAttributes(readFunctionPtr, inXml, out ptr);
            return new UnprocessedXml(Exchange(ReadFunctionName, ret, ptr));
        }

        public string WriteAttributes(params ObjectInstance[] objsToWrite)
        {
            CheckStarted();
            string inXml = new GarvevexObjects(objsToWrite).Serialize();
            if (managed != null)
            {
                object[] r = Call(WriteFunctionName, inXml);
                Marshal.ThrowExceptionForHR((int)r[0]);
                return (string)r[1];
            }
            IntPtr ptr;
            int ret = fnWriteAttributes(writeFunctionPtr, inXml, out ptr);
            return Exchange(WriteFunctionName, ret, ptr);
        }

        /// <summary>
        /// The lock serializes commands with each other and with Start and Stop. The useDictionary
        /// argument is always false here.
        /// </summary>
        public string SendCommand(string reference, string InXml)
        {
            lock (this)
            {
                CheckStarted();
                if (managed != null)
                {
                    object[] r = Call(SendCmdFunctionName, InXml, false, reference);
                    Marshal.ThrowExceptionForHR((int)r[0]);
                    return (string)r[1];
                }
                IntPtr ptr;
                int ret = fnSendCommandnew(sendCmdFunctionPtr, InXml, false, reference, out ptr);
                return Exchange(SendCmdFunctionName, ret, ptr);
            }
        }

        /// <summary>
        /// Same exchange as SendCommand, under another name.
        /// </summary>
        public string GetControllerInfo(string reference, string InXml)
        {
            return SendCommand(reference, InXml);
        }

        /// <summary>Asks the MCE for the state of the network (command 213).</summary>
        public Command GetConnectionStatus()
        {
            // A command with the connection-status ID and no parameters, sent to the device
            // reference held by the connection agent.
            var command = new Command { ID = (ushort)Communication.CommunicationRequest.ConnectionStatus, Parameters = new CommandParameter[0] };
            return Command.Deserialize(SendCommand(ConnectionAgent.Instance.DeviceReferenceName, command.Serialize()));
        }
    }
}
