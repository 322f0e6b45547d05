/*
 * Finds the installed UI languages by looking at the subdirectories next to the running assembly.
 * Each subdirectory whose name is a recognised culture name becomes an entry mapping that
 * culture's name to its folder path. Folders with other names are skipped silently. Failures to
 * locate or list the directory are logged as fatal and rethrown to the caller.
 */
namespace Evvedor.Ui.Utility
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using Evvedor.Common.Logging;
    using Evvedor.Common.Logging.Impl;

    public class LanguageHelper
    {
        private readonly ILogger logWriter;
        private readonly Dictionary<string, string> languages;

        public LanguageHelper()
        {
            this.logWriter = Logger.Instance();
            this.languages = new Dictionary<string, string>();
        }

        /// <summary>
        /// Each call rescans into the same dictionary and returns it directly; keys that are
        /// already present are not added again.
        /// </summary>
        public IDictionary<string, string> GetLanguages()
        {
            this.GetInstalledLanguages();
            return this.languages;
        }

        private void GetInstalledLanguages()
        {
            try
            {
                // When GetDirectoryName returns null, an empty string is used instead.
                string currentLocation = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) ?? string.Empty;
                this.ReadDirectories(currentLocation);
            }
            catch (Exception)
            {
                this.logWriter.Fatal("LanguageHelper.GetInstalledLanguages", "Exception while identifying the directory for the language files.");
                throw;
            }
        }

        private void ReadDirectories(string executablePath)
        {
            string[] directories = Directory.GetDirectories(executablePath);

            foreach (string directory in directories)
            {
                try
                {
                    DirectoryInfo dirInfo = new DirectoryInfo(directory);
                    this.AddLanguage(dirInfo, executablePath);
                }
                catch (Exception)
                {
                    this.logWriter.Fatal("LanguageHelper.ReadDirectories", "Exception while reading the directories for the language files.");
                    throw;
                }
            }
        }

        private void AddLanguage(DirectoryInfo langDirectoryInfo, string executablePath)
        {
            try
            {
                // GetCultureInfo throws for names that are not cultures, such as a folder named
                // logs; the empty catch below treats that as "not a language".
                CultureInfo langInfo = CultureInfo.GetCultureInfo(langDirectoryInfo.Name);
                if (!this.languages.ContainsKey(langInfo.ToString()))
                {
                    // The value is built from the culture's name, not the folder's: a folder fr-FR
                    // next to an assembly in C:\App maps "fr-FR" to C:\App\fr-FR.
                    this.languages.Add(langInfo.ToString(), executablePath + @"\" + langInfo);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
