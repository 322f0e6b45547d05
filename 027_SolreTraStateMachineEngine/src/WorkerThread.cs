using System.Globalization;
using System.Threading;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// A thread that is used to asyncronously ask for messages to be dispatched to
	/// their intended instances. InstanceQueue does this.
	///
	/// Instance of the WorkerThread are not specific to an IStateMachine implementation.
	///
	/// Each worker thread wakes up when an instance has a message that is to be procesed.
	/// </summary>
	internal sealed class WorkerThread
	{
		/// <summary>
		/// Read in the naming constructor before the increment, so the first worker is "Worker
		/// Thread #0".
		/// </summary>
		private static int i = 0;

		private readonly InstanceQueue instanceQueue;

		private readonly ManualResetEvent workAvailable;

		private readonly ManualResetEvent shutdown;

		private readonly ManualResetEvent[] wakeupEvents;

		private readonly Thread worker;
		private bool started;

		internal WorkerThread( InstanceQueue instanceQueue, ManualResetEvent workAvailable, string name )
		{
			this.instanceQueue = instanceQueue;
			this.workAvailable = workAvailable;
			shutdown = new ManualResetEvent(false);
			// workAvailable is shared by all workers and manual-reset, so one item can wake
			// several workers. Those that find nothing get null from Dequeue and wait again.
			wakeupEvents = new ManualResetEvent[] {this.workAvailable, shutdown};
			worker = new Thread(new ThreadStart(Run));
			worker.Name = name;
			i++;
			started = true;
			worker.Start();
		}

		internal WorkerThread( InstanceQueue instanceQueue, ManualResetEvent workAvailable )
			: this(instanceQueue, workAvailable, "Worker Thread #" + i.ToString(null, CultureInfo.InvariantCulture) )
		{
		}

		private void Run()
		{
			while ( started )
			{
				WaitHandle.WaitAny(wakeupEvents);
				if (started)
				{
					instanceQueue.RunNextMachine();
				}
			}
		}

		internal void Finish()
		{
			// The flag is cleared before the handle is set so the loop exits. Join waits for any
			// machine event already running.
			started = false;
			shutdown.Set();
			worker.Join();
		}
	}
}
