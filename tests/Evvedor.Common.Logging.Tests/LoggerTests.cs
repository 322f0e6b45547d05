/*
 * Checks the singleton logger's file output. It writes one entry of each kind to softmon.log in
 * the base folder, then reads the file back and compares fixed columns. The 16-character column at
 * 35 holds "SAM", and the level, code and message start at column 51.
 */
using System;
using System.IO;
using System.Linq;
using Evvedor.Common.Logging.Impl;
using Xunit;

namespace Evvedor.Common.Logging.Tests
{
    public class LoggerTests
    {
        [Fact]
        public void InstanceWritesErrorInfoAndMethodEntriesInFixedColumns()
        {
            var logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "softmon.log");
            // Deleting first leaves only this test's entries in the file, so the five-line count
            // stays exact.
            File.Delete(logFile);

            var logger = Logger.Instance();
            logger.Error("E1", "failed {0}", 42);
            // The embedded newline splits this entry, so "next" becomes the third line, with no
            // date prefix.
            logger.Info("I1", "line\nnext");
            logger.MethodLog("M1");
            logger.MethodLog("M1", isStarting: false);
            // This warning is expected to be absent from the file, so it is not among the five
            // lines.
            logger.Warning("W1", "not enabled");

            var text = File.ReadAllText(logFile);
            var lines = File.ReadAllLines(logFile);
            Assert.DoesNotContain("not enabled", text);
            Assert.Equal(5, lines.Length);
            // Only lines that start with a digit, the date, are checked, so the continuation line
            // "next" is skipped.
            Assert.All(lines.Where(l => l.Length > 0 && char.IsDigit(l[0])), l => Assert.Equal("SAM", l.Substring(35, 16).TrimEnd()));
            Assert.Equal("Major   E1 failed 42", lines[0].Substring(51));
            Assert.Equal("Info    I1 line", lines[1].Substring(51));
            Assert.Equal("next", lines[2]);
            Assert.EndsWith("Info    M1 Entering to M1", lines[3]);
            Assert.EndsWith("Info    M1 Exiting to M1", lines[4]);
            Assert.Matches(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d {4}UTC[+-]\d\d:\d\d {3}", lines[0]);
        }
    }
}
