/*
 * Identifies a state machine instance by a numeric id, an application id and a machine name, and
 * lets that identity be compared, hashed, written as text, parsed back and serialized. New
 * identifiers take the engine's current names and the next value of a process-wide counter.
 */
using System;
using System.Runtime.Serialization;
using System.Globalization;
using System.Threading;

namespace SolreTra.StateMachineEngine
{
	/// <summary>
	/// Summary description for StateMachineIdentifier.
	/// </summary>
	[Serializable()]
	public sealed class StateMachineIdentifier : ISerializable
	{
		private class Field
		{
			public const string MachineName = "machineName";
			public const string ApplicationId = "applicationId";
			public const string Id = "id";

			private Field()
			{}
		}

		private static readonly Engine dispatcher = Engine.Instance;
		private static long count = 0;

		private readonly long id;
		private readonly string machineName;
		private readonly string applicationId;
		private string toString;

		/// <summary>
		/// Interlocked.Increment gives each identifier built here its own id even when machines are
		/// created on several threads at once, the first getting 1. Before the engine is started
		/// with a communication bridge, both names are null.
		/// </summary>
		public StateMachineIdentifier() : this(dispatcher.MachineName, dispatcher.ApplicationId, Interlocked.Increment(ref count))
		{
		}

		private StateMachineIdentifier( string machineName, string appId, long id ) 
		{
			this.machineName = machineName;
			this.applicationId = appId;
			this.id = id;
			// An empty string marks the text form as not built yet; ToString fills it on first
			// use.
			toString = String.Empty;
		}

		/// <summary>
		/// Reads back the three values written by GetObjectData, parsing the id text with the
		/// invariant culture.
		/// </summary>
		private StateMachineIdentifier(SerializationInfo info, StreamingContext context)
			:
			this(info.GetString(Field.MachineName), info.GetString(Field.ApplicationId), Int64.Parse(info.GetString(Field.Id), NumberStyles.Integer, CultureInfo.InvariantCulture) )
		{
		}

		/// <summary>
		/// Reverses ToString: "7|A|M" gives id 7, application "A" and machine "M". Text without
		/// exactly three parts throws ArgumentException.
		/// </summary>
		public static StateMachineIdentifier Parse( string value )
		{
			string[] parts = value.Split(new char[] {'|'});
			if ( parts.Length != 3 )
			{
				throw new ArgumentException("Invalid id string. Format is 'int64:string:string'");
			}
			return new StateMachineIdentifier(parts[2], parts[1], Int64.Parse(parts[0], NumberStyles.Integer, CultureInfo.InvariantCulture));
		}

		internal long LocalId
		{
			get
			{
				return id;
			}
		}

		public bool IsLocal
		{
			get
			{
				// If the engine was started without a bridge, both sides are null and the
				// identifier counts as local.
				return machineName == dispatcher.MachineName;
			}
		}

		public string MachineName
		{
			get
			{
				return machineName;
			}
		}

		#region ISerializable Members

		public void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue(Field.MachineName, machineName);
			info.AddValue(Field.ApplicationId, applicationId);
			info.AddValue(Field.Id, id);
		}

		#endregion

		#region Object Members

		public override bool Equals( object obj )
		{
			if ( obj == null )
				return false;
			if ( ! (obj is StateMachineIdentifier) )
				return false;

			StateMachineIdentifier id = (StateMachineIdentifier) obj;

			// All three parts must match, so the same id under another application or machine
			// stays distinct.
			return id.id == this.id && id.applicationId == this.applicationId && id.machineName == this.machineName;
		}

		public override int GetHashCode()
		{
			// The hash comes from the cached text, which is built from the same three values
			// Equals compares, so equal identifiers hash alike.
			if ( toString.Length == 0 )
			{
				ToString();
			}
			return toString.GetHashCode();
		}

		public override string ToString()
		{
			if ( toString.Length == 0 )
			{
				toString = string.Join("|", new string[] {id.ToString(null, CultureInfo.InvariantCulture), applicationId, machineName});
			}
			return toString;
		}

		#endregion

		public static bool operator ==(StateMachineIdentifier i1, StateMachineIdentifier i2)
		{
			// Casting to object keeps these null checks from calling this operator again.
			if ( (object) i1 == null && (object) i2 == null )
				return true;
			if ( (object) i1 == null || (object) i2 == null )
				return false;
			return i1.Equals(i2);
		}

		public static bool operator !=(StateMachineIdentifier i1, StateMachineIdentifier i2)
		{
			return !(i1 == i2);
		}
	}
}
