namespace Evvedor.Service.Constants;

/// <summary>Values the licence service keeps for the current call.</summary>
public static class ClcConstants
{
	/// <summary>The user named in the caller's clc-header.</summary>
	public static string LoggedInUserName { get; set; }
}
