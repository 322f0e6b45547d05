using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Plugins;
using SolreTra.Tools.Plugins.Files;
using SolreTra.Tools.Translations;

namespace SolreTra.Tools.Garvevex.Plugins.Translations.Implementations
{
    /// <summary>
    /// Garvevex implementation of the TranslationPlugin
    /// </summary>
    [Plugin("Translations", "2.0.0.0", PluginType.Singleton)]
    public class TranslationsPlugin : ITranslationPlugin
    {
        /// <summary>
        /// Retrieves the translation source for a locale.
        /// </summary>
        /// <param name="locale">The locale to retrieve translations for.</param>
        /// <param name="fileSource">The source of the translation files</param>
        /// <returns>The translation source, or null if the locale is not available.</returns>
        public ITranslationSource GetTranslationSource(string locale, IFileSource fileSource)
        {
            // Null or empty locales are rejected before the directory lookup, which would
            // otherwise match nothing or fail on null.
            if (string.IsNullOrEmpty(locale))
            {
                throw new ArgumentException($"A value for '{nameof(locale)}' must be specified", nameof(locale));
            }

            // Locale directories are matched case-insensitively, so "en-us" finds "EN-US".
            var dir = fileSource.Root.Directories.FirstOrDefault(
                (IDirectory d) => d.Name.Equals(locale, StringComparison.OrdinalIgnoreCase));
            if (dir == null) return null;

            // The set sizes file is optional at the root; a null file makes every set size null.
            var setFile =
                fileSource.Root.Files.FirstOrDefault(file => file.Name.Equals("setsizes.properties", StringComparison.OrdinalIgnoreCase));

            return new TranslationSource(dir, setFile);
        }

        public List<string> GetSupportedLocales(IFileSource fileSource)
        {
            // Every root directory is reported as a locale, whether or not it holds translation
            // files.
            return fileSource.Root.Directories.Select(dir => dir.Name).ToList();
        }
    }
}
