using System.Threading;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// When the instance puts an event to dispatch,
	/// if there is no pending work to be done then the
	/// dispatcher wakes up.
	/// 
	/// Only one instance of this class is required.
	/// </summary>
	internal sealed class DispatchThread
	{
		/// <summary>
		/// Shared with the engine, which sets it when the dispatch queue gains its first item and
		/// resets it when the queue drains.
		/// </summary>
		private readonly ManualResetEvent wakeup;

		private readonly Thread worker;
		private bool started;
		private readonly Engine dispatcher;

		internal DispatchThread( Engine dispatcher, ManualResetEvent wakeup, string name )
		{
			this.wakeup = wakeup;
			worker = new Thread(new ThreadStart(Run));
			worker.Name = name;
			started = true;
			this.dispatcher = dispatcher;
			worker.Start();
		}

		/// <summary>
		/// Each wake-up makes one Dispatch call. The handle stays set while events remain, so the
		/// loop repeats until Dispatch resets it.
		/// </summary>
		private void Run()
		{
			while (started)
			{
				wakeup.WaitOne();
				if (started)
				{
					dispatcher.Dispatch();
				}
			}
		}

		internal void Finish()
		{
			// The flag is cleared before the handle is set, so the woken loop sees false and exits
			// instead of dispatching again.
			started = false;
			wakeup.Set();
			worker.Join();
		}
	}
}
