using SolreTra.Tools.Useful.Extensions;
using System;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
	/// <summary>
	/// Container for defining a hardware port.
	/// </summary>
	public class HardwarePort {
		#region Properties
		/// <summary>
		/// The model for the port.
		/// </summary>
		public IOPortModel PortModel { get; private set; }
		/// <summary>
		/// The device the port is located on.
		/// </summary>
		public Device Device { get; private set;}
		#endregion

		#region Constructor
		/// <summary>
		/// Creates a new instance of the object.
		/// </summary>
		/// <param name="device">The device the port is located on.</param>
		/// <param name="portModel">The model for the port.</param>
		internal HardwarePort( Device device, IOPortModel portModel ) {
			// Neither argument is checked for null; Equals and GetHashCode dereference both.
			this.PortModel = portModel;
			this.Device = device;
		}
		#endregion

		#region Object equality testers
		public override bool Equals( object obj ) {
			if( ( null == obj ) ) { return false; }
			HardwarePort other = obj as HardwarePort;
			// Uses the overloaded ==, which short-circuits on reference equality and null before
			// calling Equals, so this check cannot recurse back into Equals.
			if( ( default( HardwarePort ) ) == other ) { return false; }
			return ( ( this.PortModel.Equals( other.PortModel ) ) &&
				( this.Device.Equals( other.Device ) ) );
		}

		public override int GetHashCode() {
			// Combines both members so ports that are equal by Equals also hash alike; unchecked
			// lets the multiply wrap instead of throwing on overflow.
			return unchecked( ( 17 * 486187739 +
				this.PortModel.GetHashCode() ) * 486187739 +
				this.Device.GetHashCode() );
		}

		public static bool operator ==( HardwarePort a, HardwarePort b ) {
			if( ReferenceEquals( a, b ) ) { return true; }
			// Casting to object forces reference comparison with null; using == on HardwarePort
			// here would call this operator again and recurse.
			if( ( ( null == (object)a ) || ( null == (object)b ) ) ) { return false; }
			return a.Equals( b );
		}

		public static bool operator !=( HardwarePort a, HardwarePort b ) {
			return !( a == b );
		}
		#endregion

		#region ToString
		public override string ToString() {
			return "{0} on {1}".FormatInvariant( this.PortModel, this.Device );
		}
		#endregion
	}
}
