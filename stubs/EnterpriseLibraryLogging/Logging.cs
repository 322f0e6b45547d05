// Stand-in for Microsoft Enterprise Library Logging (Microsoft.Practices.EnterpriseLibrary.Logging and
// .Common.Configuration), which no package registry serves. It reads the <loggingConfiguration> section of
// the given config file (flat-file listeners with fileName and formatter, text formatters with a template,
// categorySources naming listeners) and appends each written entry, formatted by its template, to the files
// of the listeners of the entry's categories. Template tokens: {property(Name)}, {message}, {eventid},
// {severity}, {category}, {timestamp}, {newline}, {tab}.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration
{
    public interface IConfigurationSource
    {
        XElement GetSection(string sectionName);
    }

    public class FileConfigurationSource : IConfigurationSource
    {
        private readonly string configurationFilepath;

        public FileConfigurationSource(string configurationFilepath)
        {
            this.configurationFilepath = configurationFilepath;
        }

        public XElement GetSection(string sectionName)
        {
            return XDocument.Load(configurationFilepath).Root?.Element(sectionName);
        }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;

    public class LogEntry
    {
        public int EventId { get; set; }
        public TraceEventType Severity { get; set; } = TraceEventType.Information;
        public string Message { get; set; } = string.Empty;
        public ICollection<string> Categories { get; set; } = new List<string>();
        public DateTime TimeStamp { get; set; } = DateTime.UtcNow;
    }

    public class LogWriterFactory
    {
        private readonly IConfigurationSource configurationSource;

        public LogWriterFactory(IConfigurationSource configurationSource)
        {
            this.configurationSource = configurationSource;
        }

        public LogWriter Create()
        {
            var section = configurationSource.GetSection("loggingConfiguration")
                          ?? throw new InvalidOperationException("The configuration section loggingConfiguration is missing.");
            var templates = Adds(section.Element("formatters"))
                .ToDictionary(f => (string)f.Attribute("name"), f => (string)f.Attribute("template") ?? "{message}");
            var files = new Dictionary<string, KeyValuePair<string, string>>();
            foreach (var listener in Adds(section.Element("listeners")))
            {
                var fileName = (string)listener.Attribute("fileName");
                if (fileName == null) continue;
                if (!Path.IsPathRooted(fileName))
                    fileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName);
                templates.TryGetValue((string)listener.Attribute("formatter") ?? string.Empty, out var template);
                files[(string)listener.Attribute("name")] = new KeyValuePair<string, string>(fileName, template ?? "{message}");
            }
            var categories = Adds(section.Element("categorySources")).ToDictionary(
                c => (string)c.Attribute("name"),
                c => Adds(c.Element("listeners")).Select(l => (string)l.Attribute("name"))
                    .Where(files.ContainsKey).Select(n => files[n]).ToList());
            return new LogWriter(categories);
        }

        private static IEnumerable<XElement> Adds(XElement parent)
        {
            return parent == null ? Enumerable.Empty<XElement>() : parent.Elements("add");
        }
    }

    public class LogWriter
    {
        private static readonly Regex Token = new Regex(@"\{(property\((\w+)\)|\w+)\}");
        private readonly Dictionary<string, List<KeyValuePair<string, string>>> categories;
        private readonly object writeLock = new object();

        internal LogWriter(Dictionary<string, List<KeyValuePair<string, string>>> categories)
        {
            this.categories = categories;
        }

        public void Write(LogEntry entry)
        {
            // Categories with no source of their own are skipped here, whereas the library sends
            // such entries to its special notProcessed and allEvents sources when they are
            // configured; this stub reads no special sources at all.
            lock (writeLock)
                foreach (var category in entry.Categories)
                    if (categories.TryGetValue(category, out var targets))
                        foreach (var target in targets)
                            File.AppendAllText(target.Key, Format(target.Value, entry, category) + Environment.NewLine);
        }

        private static string Format(string template, LogEntry entry, string category)
        {
            return Token.Replace(template, m =>
            {
                if (m.Groups[2].Success)
                    return Convert.ToString(entry.GetType().GetProperty(m.Groups[2].Value)?.GetValue(entry, null));
                switch (m.Groups[1].Value.ToLowerInvariant())
                {
                    case "message": return entry.Message;
                    case "eventid": return entry.EventId.ToString();
                    case "severity": return entry.Severity.ToString();
                    case "category": return category;
                    case "timestamp": return entry.TimeStamp.ToString("yyyy-MM-dd HH:mm:ss");
                    case "newline": return Environment.NewLine;
                    case "tab": return "\t";
                    // Tokens that are not listed above, such as {title}, {priority} or {machine},
                    // stay in the line as written in this stub, whereas the library's text
                    // formatter fills them in.
                    default: return m.Value;
                }
            });
        }
    }
}
