using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
	using SolreTra.Garvevex.DataAccess.DataTypes;
	using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
	using System.Collections.Generic;

	/// <summary>
	/// This class talks to the CCT's MCE via unmanaged code.
	/// </summary>
	/// <remarks>
	/// Class can return exceptions ApplicationException.
	/// </remarks>
	internal class CCTMceAdapter : IServiceAdapter
	{
		/// <summary>
		/// Whether the MCE has been started.
		/// </summary>
		protected bool isStarted = false;

		/// <summary>
		/// The first function that's called on startup (required).
		/// </summary>
		protected const string StartFunctionName = "fnCCTMCEStartup";

		/// <summary>
		/// Handle for the DLL function that gets called on startup.
		/// </summary>
		protected IntPtr startFunctionPtr = IntPtr.Zero;

		/// <summary>
		/// Handle for the loaded library.
		/// </summary>
		protected IntPtr dll = IntPtr.Zero;

		/// <summary>
		/// Handle for the DLL function that stops the MCE.
		/// </summary>
		protected IntPtr stopFunctionPtr = IntPtr.Zero;

		/// <summary>
		/// The instance to this adapter.
		/// </summary>
		private static CCTMceAdapter instance;

		/// <summary>
		/// Message prefix used when a function pointer can't be obtained.
		/// </summary>
		private const string funcPtrError = "Error starting MCE: Unable to get a function pointer to ";

		/// <summary>
		/// Wrapper for the FDB stored procedures.
		/// </summary>
		private readonly FdbStoredProcWrapper fdbWrapper = new FdbStoredProcWrapper();

		/// <summary>
		/// Default Constructor.
		/// </summary>
		/// <remarks></remarks>
		protected CCTMceAdapter()
		{
			// Simulation values are the defaults; Start may replace dllName with a
			// version-specific file.
			dllName = simDllName;
			className = simClassName;
			mceStartError = simMceStartError;
		}

		/// <summary>
		/// Gets the instance to this MCE adapter.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		internal static CCTMceAdapter Instance
		{
			// Created on first access and created again after Stop clears the field, which gives
			// the new instance fresh simulation defaults.
			get { return instance ?? (instance = new CCTMceAdapter()); }
		}

		// These are SIM items.
		/// <summary>
		/// Name of the simulation DLL.
		/// </summary>
		private const string simDllName = "cctsimmce.dll";
		/// <summary>
		/// Simulation Handler class name.
		/// </summary>
		private const string simClassName = "SimulationMceAdapter";
		/// <summary>
		/// Message to display if an error occurs while trying to start the simulation MCE.
		/// </summary>
		private const string simMceStartError = "Error starting Simulation MCE. ";

		/// <summary>
		/// Method that gets all the function pointers to the MCE functions.
		/// </summary>
		/// <remarks></remarks>
		protected void InitAllFunctions()
		{
			// Every export is resolved before any is checked. The first missing one, in this
			// order, names the exception.
			startFunctionPtr = GetProcAddress(dll, StartFunctionName);
			readFunctionPtr = GetProcAddress(dll, readFunctionName);
			sendCmdFunctionPtr = GetProcAddress(dll, sendCmdFunctionName);
			writeFunctionPtr = GetProcAddress(dll, writeFunctionName);
			stopFunctionPtr = GetProcAddress(dll, stopFunctionName);

			if (startFunctionPtr == IntPtr.Zero)
			{
				throw new ApplicationException(funcPtrError + StartFunctionName);
			}

			if (readFunctionPtr == IntPtr.Zero)
			{
				throw new ApplicationException(funcPtrError + readFunctionName);
			}

			if (sendCmdFunctionPtr == IntPtr.Zero)
			{
				throw new ApplicationException(funcPtrError + sendCmdFunctionName);
			}

			if (writeFunctionPtr == IntPtr.Zero)
			{
				throw new ApplicationException(funcPtrError + writeFunctionName);
			}

			if (stopFunctionPtr == IntPtr.Zero)
			{
				throw new ApplicationException(funcPtrError + stopFunctionName);
			}
		}

		/// <summary>
		/// Starts the MCE Adapter
		/// </summary>
		/// <param name="moiPath">The path to use for the da.moi configuration file.</param>
		/// <param name="classId"></param>
		/// <remarks></remarks>
		internal virtual void Start(string moiPath, string classId)
		{
			System.Version dbver = FdcStaticData.DatabaseVersion;
			string dllpath = null;
			string dllprefix = CCTConfiguration.GetProperty("da.simulationengine");
			try
			{
				byte asmMaj = FdcStaticData.ACSVersion;
				byte asmMin = FdcStaticData.DMCSVersion;
				string binpath  = CCTConfiguration.GetProperty("da.SimulationAssemblyPath");
				string newdll = "";
				// Lookup order: version plus class file, then version-only file, then the bare
				// prefix in the assembly path. With prefix "sim", database 10.1, ACS 2, DMCS 3 and
				// class "185", it tries "sim10.1_2_3_185.dll" and then "sim10.1_2_3.dll".
				newdll = string.Format("{0}{1}.{2}_{3}_{4}_{5}.dll", dllprefix, dbver.Major, dbver.Minor, asmMaj, asmMin, classId);

				string newpath = Path.Combine(binpath, newdll);
				if (File.Exists(newpath))
				{
					dllName = newdll;
					dllpath = binpath;
				}

				if (dllpath == null)
				{
					newdll = string.Format("{0}{1}.{2}_{3}_{4}.dll", dllprefix, dbver.Major, dbver.Minor, asmMaj, asmMin);

					newpath = Path.Combine(binpath, newdll);
					if (File.Exists(newpath))
					{
						dllName = newdll;
						dllpath = binpath;
					}
				}
			}
			catch
			{
			}
			if (dllpath == null)
			{
				// Fallback is the unversioned engine next to the application assemblies.
				dllpath = Path.GetFullPath(CCTConfiguration.AssemblyPath);
				dllName = dllprefix + ".dll";
			}

			string libpath = Path.Combine(dllpath, dllName);
			dll = LoadLibrary(libpath);
			if (dll == IntPtr.Zero)
			{
				// SetLastError on the LoadLibrary import makes this error code available. It has
				// to be read before any other interop call overwrites it.
				int error = Marshal.GetLastWin32Error();
				Win32Exception exc = new Win32Exception(error);

				Trace.WriteLine(TraceLevel.Warning, string.Format("{0} Unable to perform LoadLibrary on {1}: {2} {3}",
				                                                  mceStartError, libpath, error, exc.Message), "CCTMceAdapter", "Start");
				throw new ApplicationException("simulation.error.loadingDependency");
			}

			InitAllFunctions();

			// The load directory is passed as the apps path, so the engine is started from the
			// same directory its DLL came from. Zero means success.
			var startResult = fnCCTSimMCEStartup(startFunctionPtr, dllpath, moiPath, (ushort) FdcStaticData.ProductType);

			if (startResult == 0)
			{
				isStarted = true;
				return;
			}

			// Abort forces the shutdown call and FreeLibrary even though isStarted is still false.
			// It also clears the singleton, so a failed start leaves nothing loaded.
			Stop(true);
			throw new ApplicationException(
				mceStartError + "fnCCTMCEStartup (appsPath, moiPath) returned a value of: " + startResult);
		}

		/// <summary>
		/// CallWindowProc calls the function pointer in its first argument and passes the remaining
		/// values through as that function's arguments. This lets each engine export be called
		/// through a pointer from GetProcAddress without a typed delegate.
		/// </summary>
		[DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
		private static extern int fnCCTSimMCEStartup(IntPtr funcPtr, string appsDLLPath, string ptrNewArchiveFilenameAndPath,
			ushort productType);

		/// <summary>
		/// Stops the MCE adapter.
		/// </summary>
		/// <remarks></remarks>
		internal virtual void Stop()
		{
			Stop(false);
		}

		/// <summary>
		/// Stops the MCE adapter.
		/// </summary>
		/// <remarks></remarks>
		internal virtual void Stop(bool abort)
		{
			lock (this)
			{
				if (isStarted || abort)
				{
					// With abort set, shutdown is called even when the engine never started. This
					// relies on stopFunctionPtr already being resolved.
					var shutDownValue = fnMCEShutdown(stopFunctionPtr);
					if (shutDownValue == 0 || abort)
					{
						isStarted = false;

						// Allow the next start call to resinstantiate.    
						instance = null;

						// The library is freed only after shutdown returns. Once it is freed,
						// every stored function pointer is invalid.
						var libStatus = FreeLibrary(dll);
						if (!libStatus)
						{
							int error = Marshal.GetLastWin32Error();
							string s = "Error stopping MCE. FreeLibrary() returned: " + error;
							Trace.WriteLine(TraceLevel.Error, s, className, "Stop");
							throw new ApplicationException();
						}
					}
					else
					{
						// When shutdown fails without abort, the library stays loaded and
						// isStarted stays true, so Stop can be retried.
						throw new ApplicationException("Error stopping MCE. fnMCEShutdown() returned a value of: " + shutDownValue);
					}
				}
			}
		}

		[DllImport("Kernel32", SetLastError = true)]
		protected static extern IntPtr LoadLibrary(string path);

		[DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
		protected static extern int fnMCEShutdown(IntPtr funcPtr);

		[DllImport("Kernel32", SetLastError = true)]
		protected static extern bool FreeLibrary(IntPtr lib);

		/// <summary>
		/// Name of the library to load.
		/// </summary>
		protected string dllName = "";
		/// <summary>
		/// Name to use for all messages.
		/// </summary>
		protected string className = "";
		/// <summary>
		/// String to use when start errors occur.
		/// </summary>
		protected string mceStartError = "";

		// functions that can be started on start up
		/// <summary>
		/// Read all requested properties from the MCE
		/// </summary>
		private const string readFunctionName = "fnReadAttributes";
		private IntPtr readFunctionPtr = IntPtr.Zero;

		// functions used for sending all commands
		/// <summary>
		/// Sends a command to the MCE.
		/// </summary>
		private const string sendCmdFunctionName = "fnSendCommandnew";
		private IntPtr sendCmdFunctionPtr = IntPtr.Zero;

		/// <summary>
		/// Write a property to the controller.
		/// </summary>
		private const string writeFunctionName = "fnWriteAttributes";
		private IntPtr writeFunctionPtr = IntPtr.Zero;

		/// <summary>
		/// Calls methods within the MCE to stop.
		/// </summary>
		private const string stopFunctionName = "fnMCEShutdown";

		[DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
		private static extern int fnReadAttributes(IntPtr funcPtr, string nbrPropertys, out IntPtr outXml);

		[DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
		private static extern int fnSendCommandnew(IntPtr funcPtr, string inXML, bool useDictionary, string reference, out IntPtr outXml);

		[DllImport("User32", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
		private static extern int fnWriteAttributes(IntPtr funcPtr, string writeAttributesXml, out IntPtr outXML);

		[DllImport("Kernel32")]
		protected static extern IntPtr GetProcAddress(IntPtr lib, string funcName);

		/// <summary>
		/// Reads the attributes from the MCE.
		/// </summary>
		/// <param name="items">The XML to send to the MCE.</param>
		/// <returns></returns>
		/// <exception cref="System.ApplicationException">MCE hasn't been started.</exception>
		public UnprocessedXml ReadAttributes(GarvevexItems items)
		{
			lock (this)
			{
			if (!isStarted ) throw new ApplicationException(className + " Not Started");
			string sInXml = items.Serialize();

			CCTConfiguration.printDebugMessage(sInXml, "XXX", "read attributes");
			IntPtr outxml;
			int intResult = fnReadAttributes(readFunctionPtr, sInXml, out outxml);
			// The returned string is copied before the buffer is freed. The HRESULT is checked
			// only after that, so the buffer is released on both success and failure. A zero
			// pointer yields null.
			string result = Marshal.PtrToStringAuto(outxml);
			Marshal.FreeBSTR(outxml);
			CCTConfiguration.printDebugMessage(result, "YYY", "read attributes");
			// Only failure (negative) HRESULTs throw; any non-negative code lets the result
			// through.
			Marshal.ThrowExceptionForHR(intResult);

			if (result == null)
			{
				Trace.WriteLine(TraceLevel.Warning, "Returning a null message", className, "ReadAttributes");
				return null;
			}
			Dictionary<string, int?> ins = new Dictionary<string, int?>();

			foreach (GarvevexItem foo in items)
			{
				// A duplicate reference overwrites the earlier entry, and the last item's class
				// wins.
				ins[foo.ReferenceString] = foo.JalberioClass;
			}
			string result1 = InvalidClassFixer.CheckForInvalidElements(result, ins);
			CCTConfiguration.printDebugMessage(result1, "ZZZ", "read attributes");
			return new UnprocessedXml(result1);
			}
		}

		/// <summary>
		/// Gets the connection status; not supported by this adapter.
		/// </summary>
		/// <returns></returns>
		public DataTypes.Command GetConnectionStatus()
		{
			throw new NotSupportedException();
		}


		/// <summary>
		/// Sends a command to the MCE.
		/// </summary>
		/// <returns></returns>
		public string SendCommand(string reference, string inXml)
		{
			lock (this)
			{
				if (!isStarted)
				{
					throw new ApplicationException(className + " Not Started");
				}
				CCTConfiguration.printDebugMessage((reference + " : " + inXml), "XXX", "SendCommand");
				IntPtr pointr = IntPtr.Zero;
				int result = fnSendCommandnew(sendCmdFunctionPtr, inXml, false, reference, out pointr);

				string toReturn = Marshal.PtrToStringAuto(pointr);
				Marshal.FreeBSTR(pointr);
				CCTConfiguration.printDebugMessage(toReturn, "YYY", "SendCommand");
				Marshal.ThrowExceptionForHR(result);

				return toReturn; // just return this
			}
		}

		/// <summary>
		/// Sends a controller information request to the MCE.
		/// </summary>
		/// <returns>The resulting xml from the MCE.</returns>
		/// <exception cref="ApplicationException">MCE hasn't Started.</exception>
		public string GetControllerInfo(string reference, string inXml)
		{
			lock (this)
			{
				if (!isStarted)
				{
					throw new ApplicationException(className + " Not Started");
				}
				CCTConfiguration.printDebugMessage((reference + " : " + inXml), "XXX", "GetControllerInfo.SendCommand");
				IntPtr pointr = IntPtr.Zero;
				int result = fnSendCommandnew(sendCmdFunctionPtr, inXml, false, reference, out pointr);

				string toReturn = Marshal.PtrToStringAuto(pointr);
				Marshal.FreeBSTR(pointr);
				CCTConfiguration.printDebugMessage(toReturn, "YYY", "GetControllerInfo.SendCommand");
				Marshal.ThrowExceptionForHR(result);

				return toReturn;
			}
		}

		/// <summary>
		/// Writes specified objects to the MCE.
		/// </summary>
		/// <param name="objsToWrite">Your collection of GarvevexObjects</param>
		/// <returns>This 'should' be the resulting xml from the MCE for writing the properties</returns>
		/// <exception cref="ApplicationException">MCE Hasn't Started</exception>
		/// <exception cref="ArgumentOutOfRangeException">
		/// objsToWrite.Length Sim Supports 1 Property
		/// </exception>
		public string WriteAttributes(params ObjectInstance[] objsToWrite)
		{
			lock (this)
			{
			if (!isStarted) throw new ApplicationException(className + " Not Started");
			// Only an adapter whose className is the simulation class limits writes to one object.
			if (className == simClassName && objsToWrite.Length > 1)
			{
				// WXI doesn't like processing collections
				throw new ArgumentOutOfRangeException("objsToWrite.Length", objsToWrite.Length, "The Simulation MCE only supports writing 1 object per message.");
			}
			string sInXml = new GarvevexObjects(objsToWrite).Serialize();

			// remove the trend (931) if it exists to prevent 410007.
			XmlDocument xdoc = new XmlDocument();
			xdoc.LoadXml(sInXml);
			XmlNamespaceManager nsmgr = new XmlNamespaceManager(xdoc.NameTable);
			// XPath ignores default namespaces, so the root's namespace is bound to "jalberio". This
			// relies on the root element being the document's first node.
			nsmgr.AddNamespace("jalberio", xdoc.FirstChild.NamespaceURI);

			XmlNodeList objs = xdoc.FirstChild.SelectNodes("jalberio:object[@classid='529'] | jalberio:object[@classid='528']", nsmgr);
			foreach (XmlNode xn in objs)
			{
				XmlNode node = xn.SelectSingleNode("jalberio:property[@id='931']", nsmgr);
				if (node != null)
				{
					xn.RemoveChild(node);
				}
			}

			sInXml = xdoc.OuterXml;
			//End Trend Property Removal

			CCTConfiguration.printDebugMessage(sInXml, "XXX", "write attributes");
			IntPtr pxmloutInfo;
			int intResult = fnWriteAttributes(writeFunctionPtr, sInXml, out pxmloutInfo);

			string result = Marshal.PtrToStringAuto(pxmloutInfo);
			CCTConfiguration.printDebugMessage(result, "YYY", "write attributes");
			Marshal.FreeBSTR(pxmloutInfo);

			// As in ReadAttributes, the output buffer is freed before a failure HRESULT is raised.
			Marshal.ThrowExceptionForHR(intResult);
			return result;
			}
		}
	}
}
