/*
 * Contract for fetching translation sets by id and checking existence.
 */
namespace SolreTra.Tools.Translations {
    public interface ITranslationSource {
        TranslationSet GetSet(int setId);

        bool Contains(int setId);
    }
}
