/*
 * Exposes the active destination, a validity check, and whether forwarding uses LAN or dial.
 */
namespace SolreTra.GarvevexIII.EventManagement.EventRouting
{
	public interface IAdsConnectionInfo
	{
		AdsDestination ActiveDestination { get; }
		bool WillForwardOverLan { get; }
		bool WillForwardOverDial { get; }
		bool IsValidAdsDefined { get; }
	}
}
