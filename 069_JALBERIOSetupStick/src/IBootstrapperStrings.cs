using System.Linq;

namespace JALBERIO.Setup.Stick
{
    // Resulting object from retrieving a set of strings from the engine
    public interface IBootstrapperStrings
    {
        string this[string id] { get; }
        bool Contains(string id);
        /// <summary>
        /// Lets the caller decide whether the default language counts as a match.
        /// </summary>
        bool Contains(string id, bool includeDefaultLanguage);
    }
}
