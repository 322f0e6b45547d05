/*
 * Loads a native engine library at run time, looks up its startup, read, write, command and
 * shutdown exports by name, and calls each one through CallWindowProc, which invokes the function
 * pointer passed as its first argument with the remaining arguments. Start must run first: it
 * picks the library file, loads it, resolves every export and calls startup, and the other calls
 * throw until startup has returned zero. ReadAttributes, WriteAttributes, SendCommand and
 * GetControllerInfo send serialized XML and copy the returned native string before freeing it.
 * These four calls and Stop lock on the instance, so they never overlap. A successful Stop clears
 * the shared instance, so the next Instance access builds a fresh adapter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    using Exceptions = System.ApplicationException;
   internal class CCTMceAdapter : IServiceAdapter
   {
      /// <summary>
      /// Shared adapter, created lazily by Instance and set back to null by a Stop that succeeds or
      /// aborts.
      /// </summary>
      private static CCTMceAdapter instance;
      // some strings
      const string simDllName = "cctsimmce.dll";
      const string simClassName = "SimulationMceAdapter";
      const string simMceStartError = "Error starting Simulation MCE. ";
      const string funcPtrError = "Error starting MCE: Unable to get a function pointer to ";


      /// <summary>
      /// Set only when the startup export returns zero; each data call checks it inside the lock
      /// before touching a function pointer.
      /// </summary>
      protected bool isStarted = false;

      /// <summary>
      /// Starts as the default simulation library name; Start replaces it with whichever file name
      /// it settles on.
      /// </summary>
      protected string dllName = "";
        protected string className = "";
        protected string mceStartError = "";
      protected const string StartFunctionName = "fnCCTMCEStartup";
        /// <summary>
        /// Routed through CallWindowProc: the first argument is the export's address and the rest
        /// are passed to it, so the extern name only labels the signature.
        /// </summary>
        [DllImport("User32", EntryPoint = "CallWindowProc", SetLastError = false, CharSet = CharSet.Unicode,
             ExactSpelling = false, CallingConvention = CallingConvention.StdCall )]
      static extern  int fnCCTSimMCEStartup( IntPtr funcPtr, string appsDLLPath , string ptrNewArchiveFilenameAndPath, ushort productType );


      /// <summary>
      /// Export addresses and the module handle stay zero until Start loads the library and
      /// InitAllFunctions resolves them.
      /// </summary>
      protected IntPtr startFunctionPtr = System.IntPtr.Zero;
      protected IntPtr dll = System.IntPtr.Zero;

	  private readonly FdbStoredProcWrapper fdbWrapper = new FdbStoredProcWrapper();

      //dll API
      [DllImport("Kernel32.dll", SetLastError = true)]
      protected static extern IntPtr LoadLibrary(string path);

      [DllImport("Kernel32.dll")]
      protected static extern IntPtr GetProcAddress(IntPtr lib, String funcName);

      const string readFunctionName = "fnReadAttributes";
      const string writeFunctionName = "fnWriteAttributes";
      const string sendCmdFunctionName = "fnSendCommandnew";
      const string stopFunctionName = "fnMCEShutdown";
      IntPtr readFunctionPtr = System.IntPtr.Zero;
      IntPtr sendCmdFunctionPtr = System.IntPtr.Zero;
      IntPtr writeFunctionPtr = System.IntPtr.Zero;
      protected IntPtr stopFunctionPtr = System.IntPtr.Zero;


      //dll API
      [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet=CharSet.Unicode)]
      protected static extern int fnMCEShutdown(IntPtr funcPtr);

      /// <summary>
      /// The out pointer is a native string that the caller copies and then releases with FreeBSTR.
      /// </summary>
      [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet=CharSet.Unicode)]
      static extern int fnReadAttributes(IntPtr funcPtr,
                                            string nbrPropertys,
                                            out IntPtr outXML);

	  [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
	  static extern int fnSendCommandnew(IntPtr funcPtr,
											string inXML,
											bool useDictionary,
											string reference,
											out IntPtr outXML);

      [DllImport("User32.dll", EntryPoint = "CallWindowProc", CharSet = CharSet.Unicode)]
      static extern int fnWriteAttributes( IntPtr funcPtr,
                                               string writeAttributesXml,
                                               out IntPtr outXML);

        [DllImport("Kernel32.dll", SetLastError = true)]
        protected static extern bool FreeLibrary(IntPtr lib);



        /// <summary>
        /// Protected so other code goes through Instance; it only loads the simulation defaults,
        /// and the real names are chosen in Start.
        /// </summary>
        protected CCTMceAdapter()
      {
         dllName = simDllName;
         className = simClassName;
         mceStartError = simMceStartError;
      }

      /// <summary>
      /// Lazily creates the adapter on first access; once Stop clears the field, the next access
      /// returns a new, unstarted adapter.
      /// </summary>
      internal static CCTMceAdapter Instance
      {
         get
         {
            if (instance == null)
               instance = new CCTMceAdapter();
            return instance;
         }
      }

      /// <summary>
      /// Needs FdcStaticData initialized first, because the library name is built from its
      /// database, ACS and DMCS versions.
      /// </summary>
      internal virtual void Start( string moiPath , string classId )
      {
          Version databaseVersion = FdcStaticData.DatabaseVersion;
          string assemblyPath = null;

          string name= CCTConfiguration.GetProperty( "da.simulationengine");

          // Any exception in this search leaves assemblyPath null, so the default library below is
          // used instead.
          try
          {
              byte ACSversion = FdcStaticData.ACSVersion;
              byte DMCSversion = FdcStaticData.DMCSVersion;
              string configPath = CCTConfiguration.GetProperty("da.SimulationAssemblyPath");
              string dllNameCandidate = "";

              //Attempt to look for an assembly that contains the class ID in the filename	
              dllNameCandidate = string.Format("{0}{1}.{2}_{3}_{4}_{5}.dll", name, databaseVersion.Major, databaseVersion.Minor, ACSversion, DMCSversion, classId);

              string assemblyPathCandidate = System.IO.Path.Combine(configPath, dllNameCandidate);
              if (System.IO.File.Exists(assemblyPathCandidate))
              {
                  dllName = dllNameCandidate;
                  assemblyPath = configPath;
              }
              else
              {
                  //Attempt to look for an assembly that doesn't contain the class ID in the filename
                  dllNameCandidate = string.Format("{0}{1}.{2}_{3}_{4}.dll", name, databaseVersion.Major, databaseVersion.Minor, ACSversion, DMCSversion);

                  assemblyPathCandidate = System.IO.Path.Combine(configPath, dllNameCandidate);
                  if (System.IO.File.Exists(assemblyPathCandidate))
                  {
                      dllName = dllNameCandidate;
                      assemblyPath = configPath;
                  }
              }
          }
          catch { }

          //if we didn't find any candidate dll, then the default behavior is to look for the first compatible one
          if (assemblyPath == null)
          {
              // Fallback: "sim.dll" in the general assembly folder, with no check that the file
              // exists; LoadLibrary reports that case.
              assemblyPath = Path.GetFullPath(CCTConfiguration.AssemblyPath);

              dllName = string.Format("{0}.dll", name);
          }

         // initialize entry point into library
         string dllPath = Path.Combine(assemblyPath , dllName);
         dll = LoadLibrary(dllPath);
		 if( dll == System.IntPtr.Zero )
		 {
			 // GetLastWin32Error is meaningful here because the LoadLibrary import sets
			 // SetLastError.
			 int lastErr  = System.Runtime.InteropServices.Marshal.GetLastWin32Error();
			 System.ComponentModel.Win32Exception win32Err = new System.ComponentModel.Win32Exception(lastErr);
			 Trace.WriteLine(TraceLevel.Warning, string.Format("{0} Unable to perform LoadLibrary on {1}: {2} {3}", mceStartError, dllPath, lastErr, win32Err.Message), "CCTMceAdapter", "Start");

             throw new ApplicationException("simulation.error.loadingDependency");
		 }



         // Loaded successfully.
         // Initialize functions.
         // If any function pointers are null, then abort.
         InitAllFunctions();

         // The chosen folder is passed as the engine's application path, and the product type is
         // narrowed to ushort.
         int ret = fnCCTSimMCEStartup( startFunctionPtr , assemblyPath, moiPath, (ushort) FdcStaticData.ProductType );
         if( ret == 0 )
            isStarted = true;
         else
         {
            // Abort-style stop shuts the engine down, frees the library and clears the shared
            // instance before the error is thrown.
            Stop(true);
            throw new ApplicationException( ( mceStartError + StartFunctionName +
               " (appsPath, moiPath) returned a value of: " + ret ) );
         }
      }

      internal virtual void Stop()
      {
         Stop( false );
      }

      internal virtual void Stop(bool abort)
      {
          // This serializes Stop with ReadAttributes, WriteAttributes, SendCommand and
          // GetControllerInfo.
          lock (this)
          {
              // With abort, shutdown is called even when not started and its result is ignored, so
              // a failed start still unloads the library.
              if (isStarted || abort)
              {
                  int ret = fnMCEShutdown(stopFunctionPtr);
                  if (ret == 0 || abort)
                  {
                      isStarted = false;
                      // Clearing the singleton lets a later Instance call build and start a new
                      // adapter.
                      instance = null; // so can reopen later
                      // close dll
                      bool freed = FreeLibrary(dll); // close library
                      // A FreeLibrary failure is traced with its Win32 error and then thrown as a
                      // plain application exception.
                      if (! freed)
                      {
                          int err = System.Runtime.InteropServices.Marshal.GetLastWin32Error();
                          string message = "Error stopping MCE. FreeLibrary() returned: " + err;

                          Trace.WriteLine(TraceLevel.Error, message, className, "Stop");
                          throw new Exceptions();	// internal error
                      }
                  }
                  else
                      throw new ApplicationException("Error stopping MCE. " + stopFunctionName + "() returned a value of: " + ret);
              }
          }
      }

      /// <summary>
      /// Serializes the requested items, sends them through the read export, and returns the reply
      /// after class corrections, or null when the engine returns no string.
      /// </summary>
      public UnprocessedXml ReadAttributes( GarvevexItems items )
      {
          lock (this)
          {
          if( !isStarted )
              throw new ApplicationException( className + " Not Started" );


          // Given the object set to read, the implementation of the MCE serializes and sends the message.
          // The implementation deserializes the response and returns the objects in a collection.
          string inXml = items.Serialize();

          CCTConfiguration.printDebugMessage(inXml, "XXX", "read attributes");
          IntPtr ptr;
          int ret = fnReadAttributes(readFunctionPtr,
                                         inXml,
                                         out ptr );

          // The string is copied before FreeBSTR and the status is checked only afterwards, so the
          // native buffer is released even when the call failed.
          string outXml = Marshal.PtrToStringAuto( ptr );

          Marshal.FreeBSTR( ptr );
          CCTConfiguration.printDebugMessage(outXml, "YYY", "read attributes");

          // Throws only for a failing HRESULT; zero and other non-negative codes fall through.
          Marshal.ThrowExceptionForHR(ret);

          if (outXml == null)
          {
              //.NET process will not have enough information, just a NULLREFERENCE exception, so push a warning message
              Trace.WriteLine(TraceLevel.Warning, "Returning a null message", className, "ReadAttributes");
              return null;
          }

          // Maps each item reference to its class; when a reference repeats, the last item's class
          // wins.
          Dictionary<string, int?> classForReference = new Dictionary<string, int?>();
          foreach (GarvevexItem item in items)
          {
              classForReference[item.ReferenceString] = item.JalberioClass;
          }

          // The reply and this map go to InvalidClassFixer, whose output is the XML that gets
          // returned.
          string invalidClassFixOutXml = InvalidClassFixer.CheckForInvalidElements(outXml, classForReference);
          
          CCTConfiguration.printDebugMessage(invalidClassFixOutXml, "ZZZ", "read attributes");

          return new UnprocessedXml(invalidClassFixOutXml);
          }
      }

      /// <summary>
      /// Sends caller-supplied XML unchanged with the dictionary flag off and returns the raw reply
      /// string.
      /// </summary>
      public string SendCommand(string reference, string InXml)
      {
          lock (this)
          {
              if (!isStarted)
                  throw new ApplicationException(className + " Not Started");
              //crossing function
              CCTConfiguration.printDebugMessage(reference + " : " + InXml, "XXX", "SendCommand");
              IntPtr ptr;
              int ret = fnSendCommandnew(sendCmdFunctionPtr, InXml, false, /*isReference*/reference, out ptr);
              string outXml = Marshal.PtrToStringAuto(ptr);
              Marshal.FreeBSTR(ptr);
              CCTConfiguration.printDebugMessage(outXml, "YYY", "SendCommand");
              Marshal.ThrowExceptionForHR(ret);
              return outXml;
          }
      }

      /// <summary>
      /// Does exactly what SendCommand does through the same export; only the debug labels differ.
      /// </summary>
      public string GetControllerInfo(string reference, string InXml)
      {
          lock (this)
          {
              if (!isStarted)
                  throw new ApplicationException(className + " Not Started");
              //crossing function
              CCTConfiguration.printDebugMessage(reference + " : " + InXml, "XXX", "GetControllerInfo.SendCommand");
              IntPtr ptr;
              int ret = fnSendCommandnew(sendCmdFunctionPtr, InXml, false, /*isReference*/reference, out ptr);
              string outXml = Marshal.PtrToStringAuto(ptr);
              Marshal.FreeBSTR(ptr);
              CCTConfiguration.printDebugMessage(outXml, "YYY", "GetControllerInfo.SendCommand");
              Marshal.ThrowExceptionForHR(ret);
              return outXml;
          }
      }

      /// <summary>
      /// Serializes the objects, strips one property from certain classes, sends the XML through
      /// the write export and returns its reply.
      /// </summary>
      public string WriteAttributes( params ObjectInstance[] objsToWrite )
      {
          lock (this)
          {
          if (!isStarted)
              throw new ApplicationException(className + " Not Started");

          // When className is the simulation class name, only one object per call is allowed; the
          // check runs before any serialization.
          if (className == simClassName && objsToWrite.Length > 1)
              throw new ArgumentOutOfRangeException("objsToWrite.Length", objsToWrite.Length, "The Simulation MCE only supports writing 1 object per message.");

          // Given the object set to write, the implementation of the MCE serializes and sends the message.
          string inXml =
              new GarvevexObjects(objsToWrite).Serialize();

          System.Xml.XmlDocument inXmlDoc = new System.Xml.XmlDocument();
          // With no resolver set, loading this XML never fetches external DTDs or entities.
          inXmlDoc.XmlResolver = null;
          inXmlDoc.LoadXml(inXml);

          System.Xml.XmlNamespaceManager nsMgr = new System.Xml.XmlNamespaceManager(inXmlDoc.NameTable);
          // Binds the prefix to the namespace of the document's first child so the XPath below
          // matches the serializer's elements.
          nsMgr.AddNamespace("jalberio", inXmlDoc.FirstChild.NamespaceURI);

          // The property is removed from every matching object that has it.
          System.Xml.XmlNodeList axisNodes = inXmlDoc.FirstChild.SelectNodes("jalberio:object[@classid='529'] | jalberio:object[@classid='528']", nsMgr);
          // Every object of class 528 or 529 loses its property with id 931 if it has one; all
          // other objects pass through untouched.
          foreach (System.Xml.XmlNode axis in axisNodes)
          {
              System.Xml.XmlNode cfmConstNode = axis.SelectSingleNode("jalberio:property[@id='931']", nsMgr);
              if (cfmConstNode != null)
              {
                  axis.RemoveChild(cfmConstNode);
              }
          }

          // The edited document is written back out as the request text.
          inXml = inXmlDoc.OuterXml;

          CCTConfiguration.printDebugMessage(inXml, "XXX", "write attributes");
          IntPtr ptr;
          int ret = fnWriteAttributes(writeFunctionPtr, inXml, out ptr);

          string result = Marshal.PtrToStringAuto(ptr);
          CCTConfiguration.printDebugMessage(result, "YYY", "write attributes");
          Marshal.FreeBSTR(ptr);

          // As in ReadAttributes, the reply is copied and freed before a failing HRESULT is
          // thrown.
          Marshal.ThrowExceptionForHR(ret);

          return result;
          }
      }

        /// <summary>
        /// Resolves all five exports before checking any, then throws for the first one found
        /// missing, in startup, read, command, write, stop order.
        /// </summary>
        protected void InitAllFunctions()
        {
            startFunctionPtr = GetProcAddress(dll, StartFunctionName);
            readFunctionPtr = GetProcAddress(dll, readFunctionName);
            sendCmdFunctionPtr = GetProcAddress(dll, sendCmdFunctionName);
            writeFunctionPtr = GetProcAddress(dll, writeFunctionName);
            stopFunctionPtr = GetProcAddress(dll, stopFunctionName);


            // test all function pointers.
            if (startFunctionPtr == System.IntPtr.Zero)
            {
                throw new ApplicationException(funcPtrError + StartFunctionName);
            }

            if (readFunctionPtr == System.IntPtr.Zero)
            {
                throw new ApplicationException(funcPtrError + readFunctionName);
            }

            if (sendCmdFunctionPtr == System.IntPtr.Zero)
            {
                throw new ApplicationException(funcPtrError + sendCmdFunctionName);
            }

            if (writeFunctionPtr == System.IntPtr.Zero)
            {
                throw new ApplicationException(funcPtrError + writeFunctionName);
            }

            if (stopFunctionPtr == System.IntPtr.Zero)
            {
                throw new ApplicationException(funcPtrError + stopFunctionName);
            }
        }

        #region IServiceAdapter Members

        /// <summary>
        /// This adapter has no connection status to report, so the call always throws
        /// NotSupportedException.
        /// </summary>
        public DataTypes.Command GetConnectionStatus()
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
