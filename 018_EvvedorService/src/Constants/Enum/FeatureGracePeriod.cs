namespace Evvedor.Service.Constants.Enum;

/// <summary>
/// Grace state of a feature as the store keeps it in "iIa": 0 none, 1 a grace licence given and
/// not started, 2 in grace (the numbers of GraceStatus).
/// </summary>
public enum FeatureGracePeriod
{
	NotAllowed = 0,
	NotStarted = 1,
	InGrace = 2
}
