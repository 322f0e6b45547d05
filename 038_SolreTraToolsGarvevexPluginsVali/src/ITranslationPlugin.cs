using System.Collections.Generic;
using SolreTra.Tools.Plugins.Files;
using SolreTra.Tools.Translations;

namespace SolreTra.Tools.Garvevex.Plugins.Translations
{
    /// <summary>
    /// A plugin that gives the translations of a locale from the files of a translations feature.
    /// </summary>
    public interface ITranslationPlugin
    {
        ITranslationSource GetTranslationSource(string locale, IFileSource fileSource);

        List<string> GetSupportedLocales(IFileSource fileSource);
    }
}
