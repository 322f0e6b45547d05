using System;
using System.Linq;

namespace Evvedor.Service.Constants;

/// <summary>
/// Unix time stamps as the licence store and the RMS runtime keep them (seconds since 1970 UTC),
/// and string checks.
/// </summary>
public static class CLCHelper
{
	private static readonly DateTime UnixEpoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

	public static double ConvertToUnixTimestamp(DateTime date)
	{
		return Math.Floor((date.ToUniversalTime() - UnixEpoch).TotalSeconds);
	}

	public static DateTime ConvertFromUnixTimestampToUtc(double timestamp)
	{
		return UnixEpoch.AddSeconds(timestamp);
	}

	public static DateTime ConvertFromUnixTimestampToLocalTime(double timestamp)
	{
		return UnixEpoch.AddSeconds(timestamp).ToLocalTime();
	}

	public static bool HasValue(string value)
	{
		return !string.IsNullOrWhiteSpace(value);
	}

	public static bool IsPrintable(string value)
	{
		return value != null && value.All(c => !char.IsControl(c));
	}
}
