namespace Evvedor.Service.Constants.Enum;

/// <summary>
/// Implicit values 0 to 2, so default(FeatureUnregisterStatus) is FeatureNotFound. Reordering
/// changes the numbers.
/// </summary>
public enum FeatureUnregisterStatus
{
	FeatureNotFound,
	FeatureRemoved,
	FeatureHistoryFound,
	// The names the licence store returns.
	DoesNotExist = FeatureNotFound,
	Remove = FeatureRemoved,
	Deregister = FeatureHistoryFound
}
