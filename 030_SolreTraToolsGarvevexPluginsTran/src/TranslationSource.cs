using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using SolreTra.Tools.Plugins.Files;
using SolreTra.Tools.Translations;

namespace SolreTra.Tools.Garvevex.Plugins.Translations.Implementations
{
    /// <summary>
    /// Implementation of <see cref="ITranslationSource"/> for the Garvevex translation files.
    /// </summary>
    public class TranslationSource : ITranslationSource
    {
        private static readonly char[] LineDelimiter = { '=' };
        
        private static readonly char KeyDelimiter = '.';

        private bool setsCached = false;

        /// <summary>
        /// The directory that contains the translations.
        /// </summary>
        private IDirectory Directory { get; }

        /// <summary>
        /// The set sizes file.
        /// </summary>
        private IFile SetSizeFile { get; }

        /// <summary>
        /// Set of all sets available in this translation source.
        /// </summary>
        private HashSet<int> setOfSets = new HashSet<int>();

        /// <summary>
        /// Instantiates new TranslationSource.
        /// </summary>
        /// <param name="directory"></param>
        /// <param name="setSizeFile"></param>
        public TranslationSource(IDirectory directory, IFile setSizeFile)
        {
            Directory = directory;
            SetSizeFile = setSizeFile;
        }

        public bool Contains(int setId)
        {
            // Set 800 lists the ids of all available sets as its member ordinals. To enumerate all sets,
            // just enumerate the ordinal entries.

            if (!setsCached)
            {
                // Set 800 uses the ids of the sets as its member ordinals, so its keys are the
                // ids; if set 800 cannot be read, GetSet returns null here.
                var allSets = GetSet(800);
                if (allSets == null)
                {
                    return false;
                }

                foreach (var entry in allSets)
                {
                    setOfSets.Add(entry.Key);
                }

                // The set list is read once per instance and is not refreshed if files change
                // later.
                setsCached = true;
            }

            return setOfSets.Contains(setId);
        }

        public TranslationSet GetSet(int setId)
        {
            // The file named after the first digit of the set id contains the set. Identify the file by its extension-free file name.

            int partitionNum = setId;
            // Reduces the id to its leading digit by repeated division, so 815 becomes 81 and then
            // 8, which picks the partition file named "8".
            while (partitionNum >= 10)
            {
                partitionNum /= 10;
            }
            // Set 0 has no leading digit of its own, so it is looked up in partition file "1".
            if (partitionNum == 0)
            {
                partitionNum = 1;
            }

            var file = Directory.Files.FirstOrDefault(f => f.Name.Equals(partitionNum.ToString(CultureInfo.InvariantCulture), 
                StringComparison.OrdinalIgnoreCase));

            // If the file cannot be found, return null.

            if (file == null) return null;

            // Read the members according to the file and order them to produce a translation set, if the file contains
            // any members for this set.

            if(!TryReadMembers(file, setId, out var members))
            {
                return null;
            }

            // The size is read from its own file and may be null when no size is configured for
            // the set.
            int? setSize = ReadSetSize(setId);

            return new TranslationSet(setId, setSize, members);
        }

        /// <summary>
        /// Try reading the members of a set as described in the given translation file.
        /// </summary>
        /// <param name="translationsFile">The file containing the members.</param>
        /// <param name="setId">Id of the set to load.</param>
        /// <param name="members">Contains all members of the set, if any could have been read.</param>
        /// <returns>True, if any member could have been read for the set. Otherwise, members is empty and false is returned.</returns>
        private bool TryReadMembers(IFile translationsFile, int setId, out Dictionary<int, string> members)
        {
            members = new Dictionary<int, string>();
            var hasMembers = false;

            using (var stream = new StreamReader(translationsFile.Open()))
            {
                // If a member is found for a translation set id, then all members for this set are written consecutively.
                // As soon as a new member is found for which the translation set id differs, then there are no more
                // members available for the given set.

                var setIdPrefix = $"{setId}{KeyDelimiter}";
                while (!stream.EndOfStream)
                {
                    var line = stream.ReadLine();
                    // The prefix includes the delimiter, so set 8 does not match lines for set 81
                    // ("81.") when looking for "8.".
                    if (!line.StartsWith(setIdPrefix))
                    {
                        // Members of a set are stored consecutively, so the first non-matching
                        // line after a match ends the set and the rest of the file is never read.
                        if (hasMembers) break;

                        // Skip to the next member if the prefix is not yet found.

                        continue;
                    }

                    // A matching line counts as membership even if its ordinal or value cannot be
                    // parsed, so a set can be returned with no members.
                    hasMembers = true;
                    // Splits on the first '=' only, so values that contain '=' keep them intact.
                    var parts = line.Split(LineDelimiter, 2);
                    if (parts.Length > 1 && int.TryParse(parts[0].Substring(setIdPrefix.Length), NumberStyles.Integer, 
                            CultureInfo.InvariantCulture, out var memberId))
                    {
                        // A repeated ordinal overwrites the earlier value, so the last line wins.
                        members[memberId] = parts[1];
                    }
                }
            }

            return hasMembers;
        }

        /// <summary>
        /// Read the size of the requested set from the set sizes file.
        /// </summary>
        /// <param name="setId">Id of the set to query.</param>
        /// <returns>If configured, the max member ordinal for the given set.</returns>
        private int? ReadSetSize(int setId)
        {
            if (SetSizeFile == null)
            {
                return null;
            }

            // Seek through the file line by line until the value for the set is read.

            var id = setId.ToString(CultureInfo.InvariantCulture);
            using (var stream = new StreamReader(SetSizeFile.Open()))
            {
                while(!stream.EndOfStream){
                    var line = stream.ReadLine();

                    // We are only interested in lines that start with the prefix ID, followed by the set id,
                    // the delimiter and the size.

                    if(line.StartsWith("ID", StringComparison.OrdinalIgnoreCase))
                    {
                        // Skips the two-character "ID" prefix, so a line "ID815=40" gives the id
                        // "815" and the size "40".
                        var parts = line.Substring(2).Split(LineDelimiter);
                        if(parts.Length > 1 && parts[0].Equals(id, StringComparison.OrdinalIgnoreCase))
                        {
                            // A size that cannot be parsed ends the search, and the set has no
                            // size.
                            if (!int.TryParse(parts[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out int size))
                            {
                                break;
                            }
                            return size;
                        }
                    }
                }
            }
            return null;
        }
    }
}
