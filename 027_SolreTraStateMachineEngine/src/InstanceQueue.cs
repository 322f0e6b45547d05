using System;
using System.Collections;
using System.Threading;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// A queue for machine instances that have placed events into their internal queues, and need
	/// to be assigned a worker thread to ask them to process their events.
	/// </summary>
	internal sealed class InstanceQueue
	{
		/// <summary>
		/// Idle before Start and after Finish. Enqueue, Dequeue and RunNextMachine do nothing while
		/// Idle.
		/// </summary>
		private enum State : int
		{
			Idle,
			ShuttingDown,
			Running
		}
		
		private static readonly InstanceQueue instance = new InstanceQueue();

		  Queue internalQueue;

		WorkerThread[] workers;

		ManualResetEvent haveItems;

		State state;

		internal void Start(int threadCount)
		{
			// Workers are created only when starting from Idle. A second Start while Running keeps
			// the existing workers and ignores threadCount.
			if (state == State.Idle)
			{
				internalQueue = new Queue();
				haveItems = new ManualResetEvent(false);

				workers = new WorkerThread[threadCount];
				for (int i = 0; i < threadCount; i++)
				{
					workers[i] = new WorkerThread(this, haveItems);
				}
			}
			state = State.Running;
		}

		/// <summary>
		/// Private ctor protects against construction by app code
		/// </summary>
		private InstanceQueue()
		{
		}

		/// <summary>
		/// The Singleton instance of the InstanceQueue
		/// </summary>
		internal static InstanceQueue Instance
		{
			get
			{
				return instance;
			}
		}

		/// <summary>
		/// called by StateMachine instances.
		/// </summary>
		/// <param name="machine"></param>
		internal void Enqueue( StateMachine machine )
		{
			if (state == State.Idle)
			{
				return;
			}

			lock (internalQueue.SyncRoot)
			{
				// A machine is queued at most once. Its own queue holds its events, so one entry
				// is enough.
				if ( ! internalQueue.Contains(machine) )
				{
					internalQueue.Enqueue(machine);
				}
				// Set even when the machine was already queued, so a worker wakes.
				haveItems.Set();
			}
		}

		/// <summary>
		/// Called by worker thread instances.
		/// </summary>
		/// <returns></returns>
		internal StateMachine Dequeue()
		{
			StateMachine machine = null;

			if (state == State.Idle)
			{
				return machine;
			}
			
			lock (internalQueue.SyncRoot)
			{
				if ( internalQueue.Count > 0 )
				{
					machine = (StateMachine) internalQueue.Dequeue();
				}
				if ( internalQueue.Count == 0 && state == State.Running )
				{
					haveItems.Reset();
				}
			}
			return machine;
		}

		internal void RunNextMachine()
		{
			if (state == State.Idle)
			{
				return;
			}

			StateMachine machine = Dequeue();
			if ( machine != null )
			{
				// Runs one event. Execute reschedules the machine itself if more events remain.
				machine.Execute();
			}
		}

		internal void Finish()
		{
			state = State.ShuttingDown;
			// Each Finish joins its thread, so workers stop one after another.
			foreach ( WorkerThread thread in workers )
			{
				thread.Finish();
			}
			state = State.Idle;
		}
	}
}
