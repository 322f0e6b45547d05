/*
 * Builds one HTML report from the bundle log and each package's log. It writes environment facts,
 * then every line of each log tagged with a category from GetLogCategory, then an overall result,
 * and finally a gzip-and-base64 block of the lines judged compressible. CreateCustomLog guards
 * GenerateLog with a process-wide flag, so only the first call produces a report. GenerateLog
 * collects span markup, and CreateLog pours it into an embedded HTML template and writes the file.
 * Line numbers and error ids run across all sections, and failures are written to the bundle log
 * rather than thrown.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Text.RegularExpressions;

namespace JALBERIO.Setup.Stick.Engines.CustomLog
{
    public class CustomLog
    {
        /// <summary>
        /// Each value selects the CSS class that GenerateLog gives a line; ToCompress instead sends
        /// the line, classed unimportant, into the compressed block.
        /// </summary>
        public enum Category
        {
            ToCompress,
            Unimportant,
            Normal,
            Property,
            Action,
            SkipAction,
            LogStart,
            Error,
            Warning
        }

        /// <summary>
        /// Captures the letters between an underscore and the '.log' ending; e.g. 'Setup_Core.log'
        /// yields 'Core', while a name with a digit after that underscore does not match.
        /// </summary>
        public const string PACKAGEMATCH = "_([a-zA-Z]*).log$";

        /// <summary>
        /// Set before generation and never cleared, so after the first call from either overload,
        /// even one whose generation failed, later calls in the process do nothing.
        /// </summary>
        private static bool CustomLogGenerated = false;

        public static void CreateCustomLog(ILog log, JALBERIO.Setup.Stick.Package[] packages, IEnvironment env, string productName)
        {
            // Replace strips every '.log', not only the ending; e.g. bundle log 'Setup.log' gives
            // base 'Setup' and report '<LocalApplicationData>\Setup.html'.
            string base_name = log.BundleLog.Name.Replace(".log", string.Empty);
            string folder_name = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\" + base_name + ".html";

            if (!CustomLogGenerated)
            {
                CustomLogGenerated = true;
                GenerateLog(log, packages, env, productName, base_name, folder_name);
            }
        }

        /// <summary>
        /// Same once-only behaviour, with the caller choosing the base name used to find package
        /// logs and the report path.
        /// </summary>
        public static void CreateCustomLog(ILog log, JALBERIO.Setup.Stick.Package[] packages, IEnvironment env, string productName, string logFileBaseName, string customLogPath)
        {
            if (!CustomLogGenerated)
            {
                CustomLogGenerated = true;
                GenerateLog(log, packages, env, productName, logFileBaseName, customLogPath);
            }
        }

        /// <summary>
        /// Gathers entries in order: environment header, one section per log file with classified
        /// lines and per-file summaries, then the overall result and the compressed block. An
        /// exception outside the per-file parsing is logged and stops the report from being
        /// written.
        /// </summary>
        private static void GenerateLog(ILog log, JALBERIO.Setup.Stick.Package[] packages, IEnvironment env, string productName, string LogFileBaseName, string CustomLogPath)
        {
            try
            {
                // elements holds visible markup in output order; compressedElements gathers
                // ToCompress lines for the encoded block. lineNumCounter numbers every entry,
                // visible or compressed, so the visible numbers skip where compressed lines went.
                List<string> elements = new List<string>();
                List<string> compressedElements = new List<string>();
                int errorCounter = 0;
                int lineNumCounter = 0;
                int failureCounter = 0;
                bool foundAnyFileContent = true;
                bool foundSuccessfulExitCode = false;

                // The environment header comes first, each entry labelled Bundle with class
                // normal.
                elements.Add(CreateLogEntry(++lineNumCounter, "Product Name: " + productName, "Bundle", "normal"));
                elements.Add(CreateLogEntry(++lineNumCounter, "Machine Name: " + env.HostName, "Bundle", "normal"));
                elements.Add(CreateLogEntry(++lineNumCounter, "OS Version: " + env.GetOsName(), "Bundle", "normal"));

                if (env.Is64Bit)
                    elements.Add(CreateLogEntry(++lineNumCounter, "OS Bitness: x64", "Bundle", "normal"));
                else if (!env.Is64Bit)
                    elements.Add(CreateLogEntry(++lineNumCounter, "OS Bitness: x86", "Bundle", "normal"));

                elements.Add(CreateLogEntry(++lineNumCounter, "Windows Update Level/Service Pack Level: " + env.GetWindowsUpdateName(), "Bundle", "normal"));

                // One entry per detected SQL Server instance, and below one per Reporting Services
                // instance; empty lists add nothing.
                foreach (JALBERIO.Setup.Stick.SQL.SqlServerInstance sqlInstance in env.LocalSqlInstances)
                    elements.Add(CreateLogEntry(++lineNumCounter, "Local SQL Instance: " + sqlInstance.ToString(), "Bundle", "normal"));

                foreach (JALBERIO.Setup.Stick.SQL.SqlServerInstance sqlInstance in env.LocalSsrsInstances)
                    elements.Add(CreateLogEntry(++lineNumCounter, "Local SQL Server Reporting Service Instance: " + sqlInstance.ToString(), "Bundle", "normal"));

                elements.Add(CreateLogEntry(++lineNumCounter, ".NET4 version detected: " + env.GetNet4VersionName(), "Bundle", "normal"));

                List<FileInfo> files = new List<FileInfo>();
                // Candidates are .log files next to the bundle log whose full path contains the
                // base name, newest first; each one found is noted in the bundle log.
                var LogFiles = log.BundleLog.Directory.EnumerateFiles().OrderByDescending(x => x.CreationTime).Where(x => x.Name.EndsWith(".log") && x.FullName.Contains(LogFileBaseName)).ToArray();
                foreach (var LogFile in LogFiles)
                    log.LogMessage("Log Found: " + LogFile.Name);

                // Add bundle log
                files.Add(new FileInfo(log.BundleLog.FullName));

                foreach (Package package in packages)
                {
                    log.LogMessage("Package: " + package.DisplayName);
                    // FirstOrDefault over the newest-first list picks the most recent log whose
                    // name ends in '<package Id>.log'; a package with none is only noted in the
                    // bundle log.
                    var LogFile = LogFiles.FirstOrDefault(x => x.Name.EndsWith(package.Id + ".log"));
                    if (LogFile != null)
                    {
                        files.Add(new FileInfo(LogFile.FullName));
                        log.LogMessage("Adding " + LogFile.FullName + " to custom log");
                    }
                    else
                    {
                        log.LogMessage("No log found for package: " + package.DisplayName);
                    }
                }

                foreach (FileInfo file in files)
                {
                    log.LogMessage("Parsing log: " + file.Name);
                    // Each file has its own try, so an unreadable log is logged and the remaining
                    // files are still parsed.
                    try
                    {
                        string packageName = string.Empty;
                        // Reset so each package's summary counts only its own errors.
                        failureCounter = 0;

                        // The package pattern is tried first, so a bundle log whose name also
                        // matches it is labelled with the captured letters rather than Bundle; an
                        // unmatched name that isn't the bundle log leaves the label empty.
                        Match mParseLogNameResult = (new Regex(PACKAGEMATCH)).Match(file.Name);
                        if (mParseLogNameResult.Success)
                            packageName = mParseLogNameResult.Groups[1].Value;
                        else if (file.Name == LogFileBaseName + ".log")
                            packageName = "Bundle";

                        // FileShare.ReadWrite lets the log be opened even if another process still
                        // has it open for writing.
                        using (FileStream stream = File.Open(file.FullName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))
                        using (StreamReader reader = new StreamReader(stream))
                        {
                            // The section heading uses the three-argument overload: the file name
                            // with no package prefix and class section.
                            elements.Add(CreateLogEntry(++lineNumCounter, file.Name, "section"));
                            string line;
                            while ((line = reader.ReadLine()) != null)
                            {
                                // Only the bundle log decides success: any line with 'Apply
                                // complete, result: 0x0' sets the flag, and nothing resets it.
                                if (packageName == "Bundle")
                                {
                                    Match mInstallSucessFulMatch = (new Regex(@"Apply complete, result: (0x\d+)")).Match(line);
                                    if (mInstallSucessFulMatch.Success && mInstallSucessFulMatch.Groups[1].Value == "0x0")
                                        foundSuccessfulExitCode = true;
                                }

                                // No Output Required Here
                                if (line.Contains("WEBCONFIGCONNSTRING") || line.Contains("g3-GarvevexReportServer;"))
                                    continue;

                                // The category becomes the entry's CSS class; only ToCompress
                                // lines go to compressedElements instead of elements.
                                switch (GetLogCategory(line))
                                {
                                    case Category.ToCompress:
                                        compressedElements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "unimportant"));
                                        break;
                                    case Category.Unimportant:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "unimportant"));
                                        break;
                                    case Category.Action:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "action"));
                                        break;
                                    case Category.LogStart:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "logstart"));
                                        break;
                                    case Category.Normal:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "normal"));
                                        break;
                                    case Category.Property:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "property"));
                                        break;
                                    case Category.SkipAction:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "skipaction"));
                                        break;
                                    case Category.Error:
                                        // Error entries also get an id, error1, error2 and so on,
                                        // counted across all files and separate from
                                        // failureCounter, which is per file.
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "error", "error" + (++errorCounter)));
                                        failureCounter++;
                                        break;
                                    case Category.Warning:
                                        elements.Add(CreateLogEntry(++lineNumCounter, line, packageName, "warning"));
                                        break;
                                    default:
                                        continue;
                                }
                            }

                            if (reader.ReadLine() == null)
                                foundAnyFileContent = false;

                            try
                            {
                                reader.Close();
                            }
                            catch (Exception ex)
                            {
                                log.LogException(ex);
                                log.LogMessage("An exception prevented StreamReader from closing.");
                            }
                        }

                        if (foundAnyFileContent == false && packageName != "Bundle")
                        {
                            // Summary for a package log: no Error lines gives the success text,
                            // otherwise the count, e.g. three errors give 'Encountered 3
                            // Error(s)'.
                            if (failureCounter == 0)
                            {
                                elements.Add(CreateLogEntry(++lineNumCounter, "Success: This Portion Of The Installation Is Complete.  No Issues Detected.", packageName, "normal"));
                            }
                            else if (failureCounter != 0)
                            {
                                elements.Add(CreateLogEntry(++lineNumCounter, "Failure: This Portion Of The Installation Encountered " + failureCounter + " Error(s)", packageName, "normal"));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failure in one file is logged, and any lines already added from it
                        // stay in the report.
                        log.LogException(ex);
                    }
                }
                // The overall result rests only on the bundle's apply line; package errors do not
                // turn it into a failure.
                if (foundSuccessfulExitCode == true)
                {
                    elements.Add(CreateLogEntry(++lineNumCounter, "Installation Result: The installation was successful.", "Bundle", "normal"));
                }
                else
                {
                    elements.Add(CreateLogEntry(++lineNumCounter, "Installation Result: The installation failed.", "Bundle", "normal"));
                }
                // The compressed entries are joined with no separator, compressed and
                // base64-encoded inside a div with id compressed.
                elements.Add("<div id=\"compressed\">");
                elements.Add(CompressString(string.Join("", compressedElements.ToArray())));
                elements.Add("</div>");

                // The bundle log's file name becomes the page title.
                CreateLog(log.BundleLog.Name, string.Join("\n", elements), CustomLogPath);
            }
            catch (Exception ex)
            {
                log.LogException(ex);
            }
        }

        /// <summary>
        /// Fills an embedded HTML template with the title and content and writes it to
        /// CustomLogPath, creating its folder first; any existing file there is overwritten.
        /// </summary>
        private static void CreateLog(string title, string content, string CustomLogPath)
        {
            // Resolves to 'JALBERIO.Setup.Stick.Engines.CustomLog.LogTemplate.html'; if no such
            // resource is embedded, the stream is null and the resulting exception ends
            // GenerateLog through its catch.
            string resourceName = (typeof(CustomLog).Namespace + ".LogTemplate.html");

            using (Stream stream = typeof(Engines.CustomLog.CustomLog).GetTypeInfo().Assembly.GetManifestResourceStream(resourceName))
            {
                byte[] buffer = new byte[stream.Length];
                stream.Read(buffer, 0, buffer.Length);
                string html_template = System.Text.Encoding.UTF8.GetString(buffer);
                // Replace swaps every occurrence of each placeholder.
                html_template = html_template.Replace("{{ page.title }}", title);
                html_template = html_template.Replace("{{ content }}", content);

                // Creates the target folder when it is missing, since StreamWriter fails on a
                // directory that does not exist.
                if (!Directory.Exists(new FileInfo(CustomLogPath).DirectoryName))
                    Directory.CreateDirectory(new FileInfo(CustomLogPath).DirectoryName);

                using (StreamWriter writer = new StreamWriter(CustomLogPath))
                {
                    writer.WriteLine(html_template);
                    try
                    {
                        writer.Close();
                    }
                    catch (Exception ex)
                    {
                        writer.WriteLine(ex);
                        writer.WriteLine("An exception prevented StreamWriter from closing.");
                    }
                }
            }
        }

        /// <summary>
        /// Classifies one line by trying patterns in a fixed order and returning on the first hit,
        /// so order matters. The order is: compressible MSI noise, forced-normal lines, debug
        /// lines, warnings, errors, actions, properties, skipped actions, a generic 'Name: text'
        /// shape, a few keywords, and Unimportant for everything else.
        /// </summary>
        public static Category GetLogCategory(string line)
        {
            // Verbose MSI lines with a prefix such as 'MSI (s) (A0:B4) [12:34:56:789]: ' followed
            // by one of the listed keywords go to the compressed block.
            Regex logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sComponent:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sNote:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sSHELL32:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sExecuting op:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sWIN64DUALFOLDERS:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sVerifying\saccessibility\sof\sfile:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sFile:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sSource for file");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sDir\s\(\w*\):");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            logRegex = new Regex(@"MSI\s\(\w\)\s\(\w\w:\w\w\)\s\[\d\d:\d\d:\d\d:\d\d\d\]:\sAPPCOMPAT:");
            if (logRegex.Match(line).Success)
                return Category.ToCompress;

            // These are tested before the error rules, so e.g. 'Product: X -- Installation
            // failed.' shows as Normal rather than Error.
            logRegex = new Regex(@"^SchedSecureObjectsRollback");
            if (logRegex.Match(line).Success)
                return Category.Normal;

            logRegex = new Regex(@"SQL Instance Name Was Found, But Attempt To Connect Failed");
            if (logRegex.Match(line).Success)
                return Category.Normal;

            logRegex = new Regex(@"Product: [\s\S]+ -- Installation failed.");
            if (logRegex.Match(line).Success)
                return Category.Normal;

            logRegex = new Regex(@"^MSI_DBG");
            if (logRegex.Match(line).Success)
                return Category.Unimportant;

            // Warnings are checked before errors, so 'WARNING - step failed' is a Warning.
            logRegex = new Regex(@"WARNING -");
            if (logRegex.Match(line).Success)
                return Category.Warning;

            logRegex = new Regex(@"CAQuietExec:\s+Type\slibrary\sexporter\swarning");
            if (logRegex.Match(line).Success)
                return Category.Warning;

            // A line with 'failed', 'cache' and 'payload' in any case is a Warning, tested before
            // the general 'failed' rule.
            logRegex = new Regex(@"failed", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success && new Regex(@"cache", RegexOptions.IgnoreCase).Match(line).Success && new Regex(@"payload", RegexOptions.IgnoreCase).Match(line).Success)
                return Category.Warning;

            // Any other 'failed' is an Error unless the line also says 'continuing'; e.g. 'Retry
            // failed, continuing' falls through to the later rules.
            logRegex = new Regex(@"failed", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success && !new Regex(@"continuing", RegexOptions.IgnoreCase).Match(line).Success)
                return Category.Error;

            // Case-sensitive 'ERROR -' or 'ERROR ('; the variable wrappers log missing names in
            // the first form.
            logRegex = new Regex(@"ERROR [-(]");
            if (logRegex.Match(line).Success)
                return Category.Error;

            // Case-insensitive 'error' followed by a space and a digit, e.g. 'Error 1603'.
            logRegex = new Regex(@"error \d", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Error;

            logRegex = new Regex(@"\*\*\*\*\* Exception");
            if (logRegex.Match(line).Success)
                return Category.Error;

            logRegex = new Regex(@"No action was taken as a system reboot is required.");
            if (logRegex.Match(line).Success)
                return Category.Error;

            logRegex = new Regex(@"begin >>");
            if (logRegex.Match(line).Success)
                return Category.Action;

            logRegex = new Regex(@"end <<");
            if (logRegex.Match(line).Success)
                return Category.Action;

            logRegex = new Regex(@"Action start");
            if (logRegex.Match(line).Success)
                return Category.Action;

            logRegex = new Regex(@"Action ended");
            if (logRegex.Match(line).Success)
                return Category.Action;

            logRegex = new Regex(@"Doing action");
            if (logRegex.Match(line).Success)
                return Category.Action;

            // Property dumps such as 'Property(S): NAME = value' and 'PROPERTY CHANGE:' lines, in
            // any case.
            logRegex = new Regex(@"property\(\w\):", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Property;

            logRegex = new Regex(@"property change:", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Property;

            logRegex = new Regex(@"Skipping action:");
            if (logRegex.Match(line).Success)
                return Category.SkipAction;

            // Put this last, just in case it's matching more specific patterns
            logRegex = new Regex(@"^(?:\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d )?(\w+): ([\s\S]+)$");
            // Matches 'Word: text', optionally after a timestamp shaped yyyy-MM-ddTHH:mm:ss and a
            // space. For example, 'Info: Detect complete' becomes Normal, while a match containing
            // LogStart or SFXCA becomes LogStart or Unimportant.
            if (logRegex.Match(line).Success)
            {
                if (line.Contains("LogStart"))
                    return Category.LogStart;
                else if (line.Contains("SFXCA"))
                    return Category.Unimportant;
                else
                    return Category.Normal;
            }

            // Lines that miss every pattern above are still Normal if they mention installation,
            // post-install or windows install, in any case.
            logRegex = new Regex(@"installation", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Normal;

            logRegex = new Regex(@"post-install", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Normal;

            logRegex = new Regex(@"windows install", RegexOptions.IgnoreCase);
            if (logRegex.Match(line).Success)
                return Category.Normal;

            return Category.Unimportant;
        }

        /// <summary>
        /// Returns base64 of a 4-byte uncompressed length in the machine's byte order
        /// (little-endian on x86 and x64), followed by the gzip stream. For example, 1000 bytes of
        /// UTF-8 text give the prefix E8 03 00 00, and a reader must skip those four bytes before
        /// gunzipping.
        /// </summary>
        public static string CompressString(string text)
        {
            byte[] buffer = System.Text.Encoding.UTF8.GetBytes(text);
            var memoryStream = new MemoryStream();
            // leaveOpen keeps memoryStream usable after the gzip stream is disposed, and disposing
            // the gzip stream first flushes its remaining bytes and footer.
            using (var gZipStream = new GZipStream(memoryStream, CompressionMode.Compress, true))
            {
                gZipStream.Write(buffer, 0, buffer.Length);
            }

            // Rewound so the whole compressed output can be read back.
            memoryStream.Position = 0;

            var compressedData = new byte[memoryStream.Length];
            memoryStream.Read(compressedData, 0, compressedData.Length);

            // The data starts at offset 4, leaving room for the length written next.
            var gZipBuffer = new byte[compressedData.Length + 4];
            Buffer.BlockCopy(compressedData, 0, gZipBuffer, 4, compressedData.Length);
            Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gZipBuffer, 0, 4);
            return Convert.ToBase64String(gZipBuffer);
        }

        /// <summary>
        /// Base form: e.g. (5, 'x', 'normal') gives '&lt;span class="logentry normal
        /// LineNum5"&gt;x&lt;br&gt;&lt;/span&gt;'; the LineNumN class carries the entry's number.
        /// </summary>
        private static string CreateLogEntry(int LineNum, string line, string classes)
        {
            return "<span class=\"logentry " + classes + " LineNum" + LineNum + "\">" + line + "<br></span>";
        }

        /// <summary>
        /// Prefixes the line with its package label, e.g. 'Core: x'.
        /// </summary>
        private static string CreateLogEntry(int LineNum, string line, string LogPart, string classes)
        {
            return CreateLogEntry(LineNum, LogPart + ": " + line, classes);
        }

        /// <summary>
        /// Same markup plus an id attribute, used for error entries so each has an id like error3.
        /// </summary>
        private static string CreateLogEntry(int LineNum, string line, string LogPart, string classes, string id)
        {
            return "<span id=\"" + id + "\" class=\"logentry " + classes + " LineNum" + LineNum + "\">" + LogPart + ": " + line + "<br></span>";
        }
    }
}
