/*
 * Holds one event routing destination: a host or IP address, how it connects, a dial priority
 * threshold and whether it is the default destination. All four values are plain settable state.
 * The three attribute properties read only the default flag, and each picks between two fixed
 * identifiers, so changing IsDefaultDestination switches all three at once.
 */
using System;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.EventManagement.EventRouting
{
	public sealed class AdsDestination
	{
		private string hostOrIp;
		private int dialPriorityThreshold;
		private bool isDefaultDestination;
		private ConnectionType connectionType;
		
		public AdsDestination() : this (string.Empty, ConnectionType.Dial, 0, false)
		{
			this.hostOrIp = string.Empty;
			this.ConnectionType = ConnectionType.Dial;
			this.dialPriorityThreshold = 0;
			this.isDefaultDestination = false;
		}

		/// <summary>
		/// A host alone implies a LAN connection, and the threshold is left at zero.
		/// </summary>
		public AdsDestination (string hostOrIp) : this (hostOrIp, ConnectionType.Lan,
														0/*unused*/, false)
		{
		}

		/// <summary>
		/// No host is given, so IsValidHostOrIp stays false until HostOrIp is set.
		/// </summary>
		public AdsDestination (bool isDefaultDest) : this (string.Empty, ConnectionType.Dial,
														   0/*unused*/, isDefaultDest)
		{
		}

		/// <summary>
		/// Each of the other constructors chains here to set all four fields.
		/// </summary>
		public AdsDestination (string hostOrIp, ConnectionType cnxType,
							   int dialThresh, bool isDefaultDest)
		{
			this.hostOrIp = hostOrIp;
			this.ConnectionType = cnxType;
			this.dialPriorityThreshold = dialThresh;
			this.isDefaultDestination = isDefaultDest;
		}

		public string HostOrIp
		{
			get { return hostOrIp; }
			set { hostOrIp = value; }
		}

		public bool IsValidHostOrIp
		{
			// False for both null and empty; a whitespace-only host still counts as valid.
			get { return !String.IsNullOrEmpty (hostOrIp); }
		}

		public int DialPriorityThreshold
		{
			get { return dialPriorityThreshold; }
			set { dialPriorityThreshold = value; }
		}
		
		public bool IsDefaultDestination
		{
			get	{ return isDefaultDestination; }
			set { isDefaultDestination = value; }
		}

		public int ConnectionTypeAttribute
		{
			get
			{
				if (isDefaultDestination)
					return 32575;	// PRIVATE_EMF_2_CONN_LOCATION;

				return 32559;		// PRIVATE_EMF_CONN_LOCATION;
			}
		}

		public int RepositoryAttribute
		{
			get
			{
				if (isDefaultDestination)
					return (32574);		// PRIVATE_EMF_2_CONN_HOST_OR_IP_ADDR

				return 32558;			// PRIVATE_EMF_CONN_HOST_OR_IP_ADDR
			}
		}

		public int DialPriorityThresholdAttribute
		{
			get
			{
				if (isDefaultDestination)
					return (2585);		// PRIVATE_EMF_2_CONN_DIAL_PRIORITY

				return 2586;			// PRIVATE_EMF_CONN_DIAL_PRIORITY
			}
		}

		#region --- ConnectionType propert ---

		public  ConnectionType ConnectionType {
			get {
				return connectionType;
			}
			set {
				connectionType = value;
			}
		}

		#endregion
	}
}
