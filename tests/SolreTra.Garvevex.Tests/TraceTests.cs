/*
 * Tests the static Trace logger used by the data-access layer: it writes only at or above its
 * configured level, and when the log is over its size limit it moves the log to a ".old" file
 * before writing. The level and size limit are static and shared by all tests, so the constructor
 * points the log into a fresh temporary directory, and Dispose restores both settings and deletes
 * that directory.
 */
using System;
using System.Diagnostics;
using System.IO;
using SolreTra.Garvevex;
using Xunit;
using DaTrace = SolreTra.Garvevex.DataAccess.Trace;

public class TraceTests : IDisposable
{
	private readonly string dir = Path.Combine(Path.GetTempPath(), "garvevex-trace-" + Guid.NewGuid().ToString("N"));
	private readonly string log;
	private readonly TraceLevel oldLevel = DaTrace.TraceLevel;
	private readonly long oldMax = DaTrace.MaxLogFileSize;

	public TraceTests()
	{
		log = Path.Combine(dir, "Diagnostics", "errorLog.txt");
		DaTrace.ErrorLogFile = log;
	}

	public void Dispose()
	{
		DaTrace.TraceLevel = oldLevel;
		DaTrace.MaxLogFileSize = oldMax;
		if (Directory.Exists(dir)) Directory.Delete(dir, true);
	}

	[Fact]
	public void WritesAtItsLevelAndRotatesTheLog()
	{
		DaTrace.TraceLevel = TraceLevel.Warning;
		DaTrace.WriteLine(TraceLevel.Info, "quiet", "Cls", "M");
		Assert.False(File.Exists(log));

		DaTrace.WriteLine(TraceLevel.Warning, "first", "Cls", "M");
		Assert.Contains("Cls.M - first", File.ReadAllText(log));

		// With a one-byte limit the log already holding "first" is over size, so this next write
		// must rotate it first.
		DaTrace.MaxLogFileSize = 1;
		DaTrace.WriteLine(TraceLevel.Error, "second", "Cls", "M");
		Assert.Contains("first", File.ReadAllText(log + ".old"));
		Assert.DoesNotContain("first", File.ReadAllText(log));
		Assert.Contains("second", File.ReadAllText(log));
	}

	[Fact]
	public void TimeStampWritesFixedUtcFormatAndRejectsOthers()
	{
		var ts = new TimeStamp(new DateTime(2024, 3, 5, 7, 8, 9, 123), 3);
		// The 123 milliseconds are dropped because the formatted value carries whole seconds, and
		// setting a string with a fractional second throws.
		Assert.Equal("2024-03-05T07:08:09Z", ts.FormattedUtcDateTime);
		Assert.Equal((ushort)576, ts.TimeZoneEnum.SetId);
		Assert.Throws<FormatException>(() => ts.FormattedUtcDateTime = "2024-03-05T07:08:09.5Z");
	}
}
