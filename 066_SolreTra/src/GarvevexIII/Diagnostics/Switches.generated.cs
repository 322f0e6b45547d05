/*
 * Lists trace switch ids, numbered from 0.
 */
namespace SolreTra.GarvevexIII.Diagnostics
{
	public enum SwitchId
	{
		// All enums should match switches.config and all other doc.
		AuditTrails,
		DeviceServices,
		EventManagement,
		General,
		GenericItemTrace,
		HistoricalData,
		MceCallbackFramework,
		MessagingServices,
		Metahost,
		Security,
		SiteServices,
		SiteWideDeviceListServer,
		ActiveDirectory,
		WebServices,
		NavTreeCacheDB,
		CovMonitorDB,
		TailoredSummaryManager,
		EventSync,
		AuditSync,
		Queueing,
		SiteReferences,

		/// <summary>
		/// Lands on 21, the count of ids above it, but only while it stays the last member.
		/// </summary>
		NumOfSwitchIds
	}
}
