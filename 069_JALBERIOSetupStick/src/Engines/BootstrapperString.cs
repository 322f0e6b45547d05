/*
 * Looks up display strings by id for the current UI culture. The constructor reads key=value lines
 * from strings.properties in a folder named after the full culture, for example de-CH. If that
 * file is missing it falls back to the two-letter language folder, de. When the language is not
 * English, it also loads the file in the "en" folder as a second table. The indexer tries the
 * culture table, then the English table, logging each fallback. It returns the literal "String not
 * found" when neither table has the id, and missing files are only logged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.XPath;
using System.Windows;
using System.Threading;

namespace JALBERIO.Setup.Stick.Engines
{
    public class BootstrapperStrings : IBootstrapperStrings
    {
        /// <summary>
        /// Entries from the culture file, with keys and values trimmed.
        /// </summary>
        private Dictionary<string, string> StringEntries = new Dictionary<string, string>();
        /// <summary>
        /// Stays empty when the UI language is English.
        /// </summary>
        private Dictionary<string, string> DefaultStringEntries = new Dictionary<string, string>();

        private ILog log;

        public BootstrapperStrings(ILog log)
        {
            this.log = log;
            
            string fileName = "strings.properties";

            FileInfo localeFile = new FileInfo(Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, Thread.CurrentThread.CurrentUICulture.Name, fileName));

            if (!localeFile.Exists)
            {
                localeFile = new FileInfo(Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, fileName));
            }

            if (localeFile.Exists)
            {
                foreach (var line in File.ReadLines(localeFile.FullName))
                {
                    // Lines starting with "#", and lines with no "=", are skipped. For "Title =
                    // Setup = Stick" only "Title" and "Setup" are kept, so text after a second "="
                    // is dropped. A key that appears twice in a file makes Dictionary.Add throw.
                    if (!line.StartsWith("#") && line.Contains("="))
                    {
                        string[] table = line.Split('=');
                        this.StringEntries.Add(table[0].Trim(), table[1].Trim());
                    }
                }
            }
            else
            {
                log.LogMessage("No strings file was found for the '" + Thread.CurrentThread.CurrentUICulture.Name + "' locale or the '" + Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName + "' language.");
            }

            if (Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName != "en")
            {
                FileInfo defaultFile = new FileInfo(Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "en", fileName));

                if (defaultFile.Exists)
                {
                    foreach (var line in File.ReadLines(defaultFile.FullName))
                    {
                        if (!line.StartsWith("#") && line.Contains("="))
                        {
                            string[] table = line.Split('=');
                            this.DefaultStringEntries.Add(table[0].Trim(), table[1].Trim());
                        }
                    }
                }
                else
                {
                    log.LogMessage("No strings file was found for the '" + "en" + "' language.");
                }
            }
        }

        static string GetAttribute(XPathNavigator node, string attributeName)
        {
            XPathNavigator attribute = node.SelectSingleNode("@" + attributeName);
            return (null == attribute) ? null : attribute.Value;
        }

        public string this[string id]
        {
            get
            {
                // Contains(id) checks only the culture table, so the English table is reached only
                // through the branch below.
                if (Contains(id))
                {
                    return this.StringEntries[id];
                }
                else if (this.DefaultStringEntries.ContainsKey(id))
                {
                    this.log.LogMessage("BootstrapperString Id '" + id + "' not found for the current language. Using default language string.");
                    return this.DefaultStringEntries[id];
                }
                else
                {
                    this.log.LogMessage("BootstrapperString Id '" + id + "' not found.");
                    return "String not found";
                }
            }
        }

        public bool Contains(string id)
        {
            return Contains(id, false);
        }

        /// <summary>
        /// With includeDefaultLanguage false only the culture table counts; with true, an id found
        /// in either table counts.
        /// </summary>
        public bool Contains(string id, bool includeDefaultLanguage)
        {
            bool exists = this.StringEntries.ContainsKey(id);
            bool hasDefault = this.DefaultStringEntries.ContainsKey(id);

            if (exists)
            {
                return true;
            }
            else if (includeDefaultLanguage & hasDefault)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
