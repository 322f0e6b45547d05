using System;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// Decouples XEStateMachine from a specific messaging technology.
	/// Each application will have different requirements about remote connectivity.
	///
	/// Implementations of this interface should consider:
	///   Connect and maintain a durable connection (methods not defined here)
	///   reflect the StateMachine's name to the Engine instance
	///   receive messages an dispatch to Engine.SendEvent( string destination, string name, object anEvent, object arguments );
	/// </summary>
	public interface ICommunication
	{
		/// <summary>
		/// Used to send an event to a remote machine.
		/// </summary>
		/// <param name="host"></param>
		/// <param name="id"></param>
		/// <param name="anEvent"></param>
		/// <param name="args"></param>
		void SendEvent( string host, StateMachineIdentifier id, object anEvent, object args );

		/// <summary>
		/// Used to send an event to a remote machine based on the name originally used
		/// to register the instance using Engine.RegisterWellKnownStateMachine
		/// </summary>
		/// <param name="host"></param>
		/// <param name="name"></param>
		/// <param name="anEvent"></param>
		/// <param name="args"></param>
		void SendEvent( string host, string name, object anEvent, object args );

		/// <summary>
		/// This module should maintain an unique identifier for the local machine.
		///
		/// Used to generate the StateMachineIdentifier for an instance.
		/// </summary>
		string MachineName
		{
			// Read once when the engine starts. Identifiers carry it, and comparing against it
			// decides local or remote delivery.
			get;
		}

		string ApplicationId
		{
			// Read once when the engine starts. It is part of each identifier's equality and
			// string form.
			get;
		}
	}
}
