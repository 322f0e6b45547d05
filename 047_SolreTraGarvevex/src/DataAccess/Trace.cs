using System;
using System.Globalization;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace SolreTra.Garvevex.DataAccess
{
	/// <summary>
	/// Writes logging messages to a text file (e.g.: to "C:\ProgramData\SolreTra\" +
	/// "GarvevexIII\DataAccess\Diagnostics\errorLog.txt")
	/// </summary>
	public class Trace
	{
		// Configurable:  log file.
		public static string ErrorLogFile
		{
			get
			{
				return errorLogFile;
			}

			set
			{
				errorLogFile = value;
			}
		}

        private static string errorLogFile = "C:/ProgramData/SolreTra/GarvevexIII/DataAccess/Diagnostics/errorLog.txt";

		// Configurable:  max log-file size; above this, the file is moved to a backup.
		public static long MaxLogFileSize
		{
			get
			{
				return maxLogFileSize;
			}
			set
			{
				maxLogFileSize = value;
			}
		}

		/// <summary>
		/// Five million bytes, counted in decimal.
		/// </summary>
		private static long maxLogFileSize = 5 * 1000 * 1000;

		#region TraceMethods

		public static void WriteLine (TraceLevel traceLevel, string message, System.Type classType, string methodName)
		{
			Trace.WriteLine (traceLevel, message, classType.Name, methodName);
		}

		public static void WriteLine (TraceLevel traceLevel, string message, string className, string methodName)
		{
			// Filtered by the static TraceLevel property, which defaults to Verbose.
			if (traceLevel <= Trace.TraceLevel)
			{
				// An unnamed thread has a null name, which renders as "[]".
				string eventInfo = string.Format (CultureInfo.CurrentUICulture, "[{0}] {1}.{2} - {3}", 
					Thread.CurrentThread.Name, className, methodName, message);
				string category = traceLevel.ToString ();

                Utility.TraceRaw (eventInfo, category);
				// Errors also go to the console, whether or not the file write below succeeds.
				if (traceLevel == TraceLevel.Error)
					Console.WriteLine (eventInfo);

				// Locking is the way that multiple threads synchronize their access to a piece of the code.
				// In this case, the lock keyword needs an object as parameter.  In C#, a "Type" implements
				// the System.Object class.  Therefore, a Type is an object and can be passed into the lock.
				//
				// Here is what the lock does:
				// A) Tries to get exclusive access to the 'Trace' class
				// B) Only allows one access at a time
				// C) Releases the lock once it is finished.
				//
				// There are a couple of usages of the locking mechanism:
				// 1) Passing in "this" - This works if the object you are serializing access in dynamic (not static).
				// 2) Passing a Type - This works for static objects.
				if (Monitor.TryEnter(typeof(Trace), TimeSpan.FromSeconds(3)))   // timeout is recommended practice
				{
					// Reached only if the class-wide lock was taken within 3 seconds. On a timeout
					// the message is missing from the file but has already reached the trace
					// listeners. The lock covers only this process, so other processes rely on the
					// sharing mode below.
					try
					{
						FileInfo outputFileInfo = new FileInfo (ErrorLogFile);
						if (outputFileInfo.Exists == false)
						{
							// if the directory the trace logs go in doesn't yet exist, create it.
							if (outputFileInfo.Directory.Exists == false)
							{
								// The directory is created only when the log file is missing.
								Directory.CreateDirectory (outputFileInfo.Directory.FullName);
							}
						}
                        else if (outputFileInfo.Length > Trace.MaxLogFileSize)
						{
							// Keeps a single backup generation: any existing .old file is deleted,
							// then errorLog.txt is moved to errorLog.txt.old.
							string backupFile = Trace.ErrorLogFile + ".old";
							FileInfo backupFileInfo = new FileInfo (backupFile);
							if (backupFileInfo.Exists)
							{
								backupFileInfo.Delete();
							}
							outputFileInfo.MoveTo (backupFile);
							// Refreshed so that the append below creates a new empty log at the
							// original path.
							outputFileInfo = new FileInfo (Trace.ErrorLogFile);
						}

						// Append mode with ReadWrite sharing lets other processes keep the log
						// open. Encoding.Default is the system ANSI code page.
						using (StreamWriter writer = new StreamWriter (outputFileInfo.Open (FileMode.Append, FileAccess.Write, FileShare.ReadWrite), 
							System.Text.Encoding.Default))
						{
							// Output the timestamp.
							// Format specification reference is at http://msdn.microsoft.com/en-us/library/aa973195(vs.71).aspx.
							DateTime nowDateTime = DateTime.Now;

                            // The UI culture's general date and time, followed by the milliseconds
                            // as a separate unpadded number, for example "7" for 7 ms.
                            String dateTimeString = String.Format(CultureInfo.CurrentUICulture, "{0} {1}", nowDateTime, nowDateTime.Millisecond);
							writer.WriteLine (dateTimeString);

                            // fix newline char to be what Notepad can handle:
                            eventInfo = eventInfo.Replace("\n", "\r\n");
                            writer.WriteLine (eventInfo);
						}

                        // That's it, baby!  We're done! happy happy joy joy!!
						return;
					}
					// EDGE CONDITION.  Two processes sharing the same log, often bad:  simply ignore...
                    catch (System.IO.IOException exception)
					{
                        // the log file is already being accessed by another process, a common condition
                        // this  i s not a disaster

                        if (traceLevel == TraceLevel.Error)
                        {
                            // IOException covers sharing violations and other I/O failures. It is
                            // reported on the console only for Error messages, and always to the
                            // trace listeners.
                            Console.WriteLine("ErrorLog.txt could not be opened because another process was using it.\n");
                            Console.WriteLine("Exception:" + exception + "\n");
                        }

                        Utility.TraceRaw("ErrorLog.txt could not be opened because another process was using it.\n", "Error");
					}
					// REAL PROBLEM:  report it...
					catch (Exception exception)
					{
						string exMessage = "Exception during Trace: " + exception;
						if (traceLevel == TraceLevel.Error)
						{
							Console.WriteLine(exMessage);
						}

                        Utility.TraceRaw(exMessage, "Error");
                    }
					finally
					{
						// Released on every path, including the early return after a successful
						// write.
						Monitor.Exit (typeof(Trace));
					}  // of locking
				} // if you could not get the lock, it means that there is another thread currently writing to the log
				// file and we ditch and continue; logs are occasionally duplicated but it seems to be the only thing we
				// can do...
			}
		}

		public static void WriteLine (TraceLevel traceLevel, Exception e, System.Type classType, string methodName)
		{
			Trace.WriteLine (traceLevel, e, classType.Name, methodName);
		}

		public static void WriteLine (TraceLevel traceLevel, Exception e, string className, string methodName)
		{
			if (traceLevel <= Trace.TraceLevel)
			{
				string formattedMessage = string.Format ("{0}.{1} - {2}", className, methodName, e.GetType ());
				string category = traceLevel.ToString ();

  				// The exception overloads write only to the trace listeners, never to the log file
  				// or the console.
  				Utility.TraceRaw (formattedMessage, category);
  				Utility.TraceRaw (e.ToString (), category);
				if (e.InnerException != null)
				{
					Utility.TraceRaw ("InnerException:\n" + e.InnerException, category);
				}
			}
		}
		#endregion TraceMethods

        /// <summary>
        /// Level of logging to display
        /// </summary>
        public static TraceLevel TraceLevel {get;set;} = TraceLevel.Verbose;
}
}
