/*
 * Times code with the Windows high-resolution counter: readings from CurrentTicks go into
 * ComputeTickDelta, which returns microseconds.
 */
using System.Runtime.InteropServices;

namespace SolreTra.Garvevex
{
	public class PerformanceTimer
	{
		static readonly double frequencyPerMicroSec;

		#region PInvokes
		[DllImport ("KERNEL32.DLL")]
		static private extern bool QueryPerformanceCounter(ref long lpPerformanceCount);

		[DllImport ("KERNEL32.DLL")]
		static extern private bool QueryPerformanceFrequency(ref long lpPerformanceFrequency);
		#endregion

		static PerformanceTimer()
		{
			long freq = long.MaxValue;
			PerformanceTimer.QueryPerformanceFrequency(ref freq);
			// Example: a 10,000,000 Hz counter gives 10 ticks per microsecond, so a delta of 2,500
			// ticks yields 250.0.
			frequencyPerMicroSec = (double) freq / 1000000.0;
		}

		public static long CurrentTicks
		{
			get
			{
				long count = long.MaxValue;
				PerformanceTimer.QueryPerformanceCounter(ref count);
				return count;
			}
		}

		public static double ComputeTickDelta (long before, long after)
		{
			long delta = after - before;

			return (double) delta / frequencyPerMicroSec;
		}
	}
}
