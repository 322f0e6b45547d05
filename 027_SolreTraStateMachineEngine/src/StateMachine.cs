using System;
using System.Collections;
using System.Text;
using System.Threading;
using System.Diagnostics;

namespace SolreTra.StateMachineEngine
{
   /// <summary>
   /// Summary description for XEStateMachine.
   /// </summary>
	public abstract class StateMachine : IDisposable
	{
		/// <summary>
		/// Used to store pointers to the dispatcher and instance queue elements.
		/// The Engine, Dispatcher, InstanceQueue, and WorkerThread are not localized,
		/// so only one engine is used across all of the machines in the app domain.
		/// </summary>
		protected static readonly Engine dispatcher = Engine.Instance;

		private static readonly InstanceQueue instanceQueue = InstanceQueue.Instance;

		#region EventArgs Class
		private class EventArgsTuple
		{
			public readonly object Event;
			public readonly object Arguments;

			public EventArgsTuple( object anEvent, object args )
			{
				Event = anEvent;
				Arguments = args;
			}
		}
		#endregion

		/// <summary>
		/// Indicates the unique instance of a machine
		/// </summary>
		private readonly StateMachineIdentifier identifier;

		/// <summary>
		/// Used to indicate if the machine has any messages.
		/// This is so that if a stop engine is called,
		/// each machine has an opportunity to process events.
		/// </summary>
		private readonly Queue queue;

		/// <summary>
		/// Used along with separate locks on the dispatcher and the instance.
		/// Synchronize both to protect ReceiveEvent from Execute.
		/// </summary>
		private ManualResetEvent empty;

		private static readonly TraceSwitch machineSwitch = dispatcher.TraceSwitch;

		private static readonly String className = typeof(StateMachine).FullName;

		protected abstract void ProcessEvent(object anEvent, object args);

		public abstract object GetState();

		/// <summary>
		/// Registration makes the machine reachable by dispatched events as soon as it is
		/// constructed.
		/// </summary>
		protected StateMachine()
		{
			queue = new Queue();
			// Captures the engine's machine name and application id as they are at this moment.
			identifier = new StateMachineIdentifier();
			dispatcher.RegisterInstance(this);

			if ( dispatcher.LogEnabled )
			{
				LogCreation();
			}
		}

		public StateMachineIdentifier Id
		{
			get
			{
				return identifier;
			}
		}

		/// <summary>
		/// Indicates if the machine has any events on its queue.
		/// </summary>
		internal bool HasEvents
		{
			get
			{
				return queue.Count > 0;
			}
		}

		public void Dispose()
		{
			// Only unregistering happens here. Events already in this machine's queue are still
			// executed by workers.
			dispatcher.UnregisterInstance(this);
			if ( dispatcher.LogEnabled )
			{
				LogDestruction();
			}
		}

		/// <summary>
		/// If the machine is to send itself an event, this is the
		/// method to use. Put the event onto the queue and register
		/// the instance to be executed.
		/// </summary>
		/// <param name="anEvent"></param>
		/// <param name="args"></param>
		internal void ReceiveEvent( object anEvent, object args )
		{
			lock (queue.SyncRoot)
			{
				queue.Enqueue(new EventArgsTuple(anEvent, args));
				// Only the change from zero to one event schedules the machine; while events
				// remain, Execute reschedules it.
				if (queue.Count == 1)
				{
					instanceQueue.Enqueue(this);
				}
			}
		}

		/// <summary>
		/// Input a single event just post a message to the
		/// dispatcher or it won't process properly.
		/// </summary>
		internal void Execute()
		{
			// Two workers can hold the same machine after a reschedule. This lock runs its events
			// one at a time, and dequeuing inside it keeps arrival order.
			lock (this)
			{
				object anEvent;
				object args;
				lock (queue.SyncRoot)
				{
					EventArgsTuple tuple = (EventArgsTuple) queue.Dequeue();
					anEvent = tuple.Event;
					args = tuple.Arguments;

					if ( empty != null && queue.Count == 0 )
					{
						// really we should signal this after the queue is empty
						empty.Set();
					}

					// Rescheduling before processing lets another worker take the machine, which
					// then waits on the lock until this event finishes.
					if ( queue.Count > 0 )
					{
						// if there is more to be processed - ask to be rescheduled
						instanceQueue.Enqueue(this);
					}
				}

				// Read before processing so the trace shows both sides of the transition.
				object previousState = GetState();
				try
				{
					ProcessEvent(anEvent, args);

					if ( dispatcher.LogEnabled )
					{
						object state = GetState();

						LogTransition(previousState, state, anEvent, args);
					}
				}
				catch ( Exception ee )
				{
					// Exceptions from ProcessEvent are swallowed so the worker thread keeps
					// running; they are only traced when logging is on.
					if ( dispatcher.LogEnabled )
					{
						LogUnhandledException(previousState, GetState(), anEvent, args, ee);
					}
				}
			}
		}

		internal void RequestToFinish( ManualResetEvent ev )
		{
			// Under the queue lock, so the check and the assignment cannot interleave with Execute
			// taking the last event.
			lock (queue.SyncRoot)
			{
				if (queue.Count == 0)
				{
					ev.Set();
				}
				else
				{
					empty = ev;
				}
			}
		}

		private void LogTransition( object state1, object state2, object anEvent, object args )
		{
			long id = identifier.LocalId;

			// e.g. "Instance of: Door Machine: 3. Transition: (Closed, Open) -> Opened."
			StringBuilder msg = new StringBuilder("Instance of: ").Append(GetType().Name).Append(" Machine: ").Append(id).Append(". Transition: (").Append(state1).Append(", ").Append(anEvent).Append(") -> ").Append(state2).Append(".");
			Log(msg.ToString(), "ProcessEvent");
		}

		private void LogCreation()
		{
			long id = identifier.LocalId;

			Log("Machine: " + id, "Constructor");
		}

		private void LogDestruction()
		{
			long id = identifier.LocalId;

			Log("Machine: " + id, "Dispose");
		}

		private void LogEventToNonOperationalMachine()
		{
			long id = identifier.LocalId;

			Log("Machine: " + id + " received an event, but it is not operational", "ProcessEvent");
		}

		private void LogUnhandledException( object state1, object state2, object anEvent, object args, Exception e )
		{
			long id = identifier.LocalId;

			StringBuilder msg = new StringBuilder("Unhandled Exception on Machine: ").Append(id).Append(". Transition: (").Append(state1).Append(", ").Append(anEvent).Append(") -> ").Append(state2).Append(". ").Append(e);
			Log(msg.ToString(), "ProcessEvent");
		}

		private void Log( string message, string methodName )
		{
			// Written at Verbose, so it shows only while the engine's TraceLevel is Verbose.
			Utility.Trace(machineSwitch, TraceLevel.Verbose, message, className, methodName);
		}
	}
}
