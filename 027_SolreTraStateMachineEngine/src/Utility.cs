/*
 * Formats trace messages and writes them through System.Diagnostics.Trace, filtered by a
 * TraceSwitch.
 */
using System;
using System.Globalization;
using System.Diagnostics;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// Utility class for XEStateMachine
	/// </summary>
	public sealed class Utility
	{
		private Utility()
		{}

		public static void Trace( TraceSwitch traceSwitch, TraceLevel traceLevel, string message, string className, string methodName )
		{
			// TraceLevel runs from Off up to Verbose, so a Verbose message is written only when
			// the switch is set to Verbose.
			if ( traceLevel <= traceSwitch.Level )
			{
				// Produces lines such as "Class.Method - message", with the level name, for
				// example "Verbose", as the category.
				String text = String.Format(CultureInfo.InvariantCulture, "{0}.{1} - {2}", className, methodName, message);

				String category = traceLevel.ToString();

				Utility.TraceRaw(text, category);
			}
		}

		/// <summary>
		/// Write a trace message.
		/// </summary>
		/// <param name="traceSwitch"></param>
		/// <param name="traceLevel"></param>
		/// <param name="e"></param>
		/// <param name="className"></param>
		/// <param name="methodName"></param>
		public static void Trace( TraceSwitch traceSwitch, TraceLevel traceLevel, Exception e, string className, string methodName )
		{
			if ( traceLevel <= traceSwitch.Level )
			{
				String text = String.Format(CultureInfo.InvariantCulture, "{0}.{1} - {2}", className, methodName, e.GetType());

				String category = traceLevel.ToString();

				Utility.TraceRaw(text, category);
				// The exception type line comes first, then the full exception text, then any
				// inner exception as a separate entry.
				Utility.TraceRaw(e.ToString(), category);
				if ( e.InnerException != null )
				{
					Utility.TraceRaw("InnerException:\n"+e.InnerException.ToString(), category);
				}
			}
		}

		public static void TraceRaw( string message, String category )
		{
			System.Diagnostics.Trace.WriteLine(message, category);
		}
	}
}
