using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.Reflection;
using System.Threading;
using System.Diagnostics;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// The manager of state machine instances.
	/// </summary>
	public sealed class Engine
	{
		/// <summary>
		/// A private subtype that is used to hold the event to be dispatched, and
		/// the instance to which it is to be sent.
		/// </summary>
		private class InstanceEventArgsTuple
		{
			public readonly StateMachineIdentifier InstanceIdentifier;
			public readonly object Event;
			public readonly object Arguments;

			public InstanceEventArgsTuple( StateMachineIdentifier instanceIdentifier, object anEvent, object args )
			{
				InstanceIdentifier = instanceIdentifier;
				Event = anEvent;
				Arguments = args;
			}
		}

		private static readonly Engine instance = new Engine();

		/// <summary>
		/// The singleton instance of the Engine component.
		/// </summary>
		public static Engine Instance
		{
			get { return instance; }
		}

		/// <summary>
		/// A collection of all instances of StateMachine. They are inserted into the collection
		/// on creation and removed on destruction.
		/// </summary>
		private readonly HybridDictionary allInstances = new HybridDictionary();

		private ICommunication communicationBridge;

		/// <summary>
		/// Used to uniquely identify a StateMachine within an application.  Value must
		/// be assigned when app code calls Start...( icomm, ... )
		/// </summary>
		private string machineName;

		/// <summary>
		/// Used to uniquely identify a StateMachine within a machine. Value must be
		/// assigned when app code calls Start...( icomm, ... )
		/// </summary>
		private string applicationId;

		/// <summary>
		/// A private collection of the instance event args tuples.
		/// Insertions occur on the sending thread.
		/// Removals occur on the dispatcher thread.
		/// </summary>
		private Queue eventQueue;

		private ManualResetEvent haveItems;

		private ManualResetEvent empty;
		private DispatchThread dispatchThread;
		private bool started;

		/// <summary>
		/// Collection of instances that are registered with a name other than their Guid.
		///
		/// Names are used for well known instances, these instances only receive events
		/// sent locally.
		/// </summary>
		private readonly HybridDictionary wellKnownInstance = new HybridDictionary();

		private InstanceQueue instanceQueue;

		private bool logEnabled;

		private readonly TraceSwitch traceSwitch;

		/// <summary>
		/// Protect against construction by app code.
		/// </summary>
		private Engine()
		{
			// The switch starts at Verbose, so machine traces appear until TraceLevel is lowered.
			traceSwitch = new TraceSwitch("machineSwitch", "Used to display trace messages for StateMachines");
			traceSwitch.Level = TraceLevel.Verbose;
		}

		internal string MachineName
		{
			get
			{
				return machineName;
			}
		}

		internal string ApplicationId
		{
			get
			{
				return applicationId;
			}
		}

		public bool LogEnabled
		{
			get
			{
				return logEnabled;
			}
			set
			{
				logEnabled = value;
			}
		}

		public TraceLevel TraceLevel
		{
			get
			{
				return traceSwitch.Level;
			}
			set
			{
				traceSwitch.Level = value;
			}
		}

		internal TraceSwitch TraceSwitch
		{
			get
			{
				return traceSwitch;
			}
		}

		public bool IsStarted
		{
			get
			{
				return started;
			}
		}

		/// <summary>
		/// The queue and handles are built before the dispatcher thread starts, because the thread
		/// waits on haveItems right away.
		/// </summary>
		public void StartStateMachineEngine( ICommunication communicationBridge, int threadCount )
		{
			eventQueue = new Queue();
			haveItems = new ManualResetEvent(false);
			// Starts signalled, so stopping with nothing ever queued does not block.
			empty = new ManualResetEvent(true);
			dispatchThread = new DispatchThread(this, haveItems, "The DISPATCHER");

			if ( communicationBridge != null )
			{
				this.communicationBridge = communicationBridge;

				// Identifiers created from here on use this name; IsLocal compares an identifier's
				// name against it.
				machineName = communicationBridge.MachineName;
				applicationId = communicationBridge.ApplicationId;
			}

			instanceQueue = InstanceQueue.Instance;
			// threadCount is the number of worker threads. With zero, queued machines never
			// execute.
			instanceQueue.Start(threadCount);

			// Set last; until now ReceiveEvent drops local events.
			started = true;
		}

		[Obsolete("Use the other overload of this method. This one will be removed.")]
		public void StartStateMachineEngine( int threadCount )
		{
			StartStateMachineEngine(null, threadCount);
		}

		public void StopStateMachineEngine()
		{
			// Cleared first so ReceiveEvent drops new local events and the dispatch queue can only
			// drain.
			started = false;

			// wait for empty queue
			empty.WaitOne();

			// The dispatcher stops only after the queue is empty, so no queued event is left
			// undelivered.
			dispatchThread.Finish();

			// set up machines to send feedback
			ArrayList list = new ArrayList();
			foreach ( StateMachine machine in allInstances.Values )
			{
				// Only machines with pending events get a handle. RequestToFinish sets it at once
				// if the machine drained in the meantime.
				if ( machine.HasEvents )
				{
					ManualResetEvent ev = new ManualResetEvent(false);
					list.Add(ev);
					machine.RequestToFinish(ev);
				}
			}
			if ( list.Count > 0 )
			{
				// wait for all events that were going to be sent to finish.
				ManualResetEvent[] evs = new ManualResetEvent[list.Count];
				list.CopyTo(evs);
				WaitHandle[] handles = evs;
				foreach ( WaitHandle handle in handles )
				{
					handle.WaitOne();
				}
			}

			// Workers are what drain machine queues, so they stop only after every machine has
			// signalled.
			instanceQueue.Finish();

			communicationBridge = null;
		}

		/// <summary>
		/// Create an instance of a StateMachine given a Type.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		public StateMachine CreateInstance( Type type )
		{
			// The type needs a public parameterless constructor. The StateMachine constructor
			// registers the new machine with the engine.
			ConstructorInfo ctor = type.GetConstructor(Type.EmptyTypes);
			return (StateMachine) ctor.Invoke(null);
		}

		/// <summary>
		/// Create an instance of a StateMachine given a class name. 
		/// </summary>
		/// <param name="className"></param>
		/// <param name="assemblyName"></param>
		/// <returns></returns>
		public StateMachine CreateInstance( string className, string assemblyName )
		{
			// Each assembly name is loaded once and then served from the cache.
			Assembly assem = getAssembly(assemblyName);
			Type t = assem.GetType(className);
			if ( t == null )
			{
				throw new ApplicationException("Unable to find the requested StateMachine (" + className + ") in the following assembly (" + assemblyName + ").");
			}
			return CreateInstance(t);
		}

		public void SendEvent( StateMachineIdentifier instanceIdentifier, object anEvent, object args )
		{
			// Local identifiers go through the dispatch queue. Remote ones go straight to the
			// bridge and are dropped when no bridge is set.
			if (instanceIdentifier.IsLocal)
			{
				ReceiveEvent(instanceIdentifier, anEvent, args);
			}
			else
			{
				//send the event to the remote agent
				if (communicationBridge != null)
				{
						communicationBridge.SendEvent(instanceIdentifier.MachineName, instanceIdentifier, anEvent, args);
				}
			}
		}

		/// <summary>
		/// Insert an instance event args tuple into the dispatcher queue.
		/// </summary>
		/// <param name="instanceIdentifier"></param>
		/// <param name="anEvent"></param>
		/// <param name="args"></param>
		private void ReceiveEvent(StateMachineIdentifier instanceIdentifier, object anEvent, object args )
		{
			if ( ! started )
			{
				return;
			}

			lock (eventQueue.SyncRoot)
			{
				eventQueue.Enqueue(new InstanceEventArgsTuple(instanceIdentifier, anEvent, args));

				// Only the change from empty to one item signals. Dispatch resets under the same
				// lock, so the handles always match the queue.
				if (eventQueue.Count == 1)
				{
					haveItems.Set();
					empty.Reset();
				}
			}

		}

		/// <summary>
		/// Dispatch events to the machines.
		/// </summary>
		internal void Dispatch()
		{
			// Removes one event per call. The machine's ReceiveEvent only queues the event and
			// schedules the machine; processing happens on a worker thread.
			lock (eventQueue.SyncRoot)
			{
				if ( eventQueue.Count > 0 )
				{
					InstanceEventArgsTuple tuple = (InstanceEventArgsTuple)  eventQueue.Dequeue();
					// Looked up by identifier value. Events for machines already disposed find
					// nothing and are dropped.
					StateMachine dispatchTo = (StateMachine) allInstances[tuple.InstanceIdentifier] ;
					if (dispatchTo != null)
					{
						dispatchTo.ReceiveEvent(tuple.Event, tuple.Arguments);
					}
				}
				if (eventQueue.Count == 0)
				{
					haveItems.Reset();
					empty.Set();
				}
			}
		}

		public void SendEvent( string destination, string name, object anEvent, object arguments )
		{
			// An empty destination, or one equal to this machine name ignoring case, means a local
			// well-known machine, e.g. "HOST1" and "host1".
			if (string.IsNullOrEmpty(destination) || string.Compare(destination, machineName, true, CultureInfo.InvariantCulture) == 0)
			{
				// A name never registered yields null here, and reading Id throws.
				StateMachineIdentifier id = ((StateMachine)wellKnownInstance[name]).Id;
				SendEvent(id, anEvent, arguments);
			}
			else
			{
				if (communicationBridge != null)
				{
					communicationBridge.SendEvent(destination, name, anEvent, arguments);
				}
			}
		}

		/// <summary>
		/// Register a WellKnown instance;
		/// </summary>
		/// <param name="machine"></param>
		/// <param name="name"></param>
		public void RegisterWellKnownStateMachine( StateMachine machine, string name )
		{
			lock (wellKnownInstance.SyncRoot)
			{
				// Registering a name again replaces the earlier machine.
				wellKnownInstance[name] = machine;
			}
		}

		/// <summary>
		/// Register the StateMachine instance on construction.
		/// </summary>
		/// <param name="machine"></param>
		internal void RegisterInstance( StateMachine machine )
		{
			lock (allInstances.SyncRoot)
			{
				// Called from the StateMachine constructor; keyed by the machine's identifier.
				allInstances[machine.Id] = machine;
			}
		}

		/// <summary>
		/// Unregister the StateMachine on Dispose.
		/// </summary>
		/// <param name="machine"></param>
		internal void UnregisterInstance( StateMachine machine )
		{
			lock (allInstances.SyncRoot)
			{
				allInstances.Remove(machine.Id);
			}
		}

		/// <summary>
		/// Cache of assemblies because establishing an assembly is
		/// expensive.
		/// </summary>
		private static readonly HybridDictionary assems = new HybridDictionary();


		/// <summary>
		/// Create or return a cached instance of an assembly.
		/// </summary>
		/// <param name="assemName"></param>
		/// <returns></returns>
		private Assembly getAssembly( string assemName )
		{
			lock (assems.SyncRoot)
			{
				//try to reuse the assembly (instead of loading it each time)
				Assembly assem = (Assembly) assems[assemName];
				if ( assem == null )
				{
					assem = Assembly.LoadFrom(assemName);
					// Keyed by the exact string, so two spellings of one path are cached
					// separately.
					assems.Add(assemName, assem);
				}
				return assem;
			}
		}
	}
}
