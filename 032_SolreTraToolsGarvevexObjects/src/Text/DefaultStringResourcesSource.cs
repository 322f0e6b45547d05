/*
 * Loads key/value text pairs once, at construction, from a resource embedded in this assembly into
 * a dictionary. Contains and Get then only read that dictionary. Each line is split at its first
 * '=', and both halves are trimmed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.Text
{
    /// <summary>
    /// A loaded txt file that represents a given language.
    /// </summary>
    public class DefaultStringResourcesSource : IStringResourceSource, IValidationsStringSource
    {
        /// <summary>
        /// Reads from the default language txt file embedded in this assembly when it makes the class.
        /// </summary>
        public DefaultStringResourcesSource()
        {
            strings = new Dictionary<string, string>();

            using (Stream myFile = GetType().Assembly.GetManifestResourceStream("SolreTra.Tools.Garvevex.Objects.Text.default-string-resources.txt"))
            using (StreamReader myFileReader = new StreamReader(myFile))
            {
                string readLine = myFileReader.ReadLine();
                while (readLine != null)
                {
                    // Splitting with a limit of 2 keeps any later '=' in the value, so "a = b=c"
                    // gives key "a" and value "b=c". A line with no '=' yields one piece and is
                    // skipped.
                    string[] splitString = readLine.Split(new[] { '=' }, 2);
                    if (splitString.Length == 2)
                    {
                        string key = splitString[0].Trim();
                        // Assigning through the indexer lets a repeated key overwrite the earlier
                        // value instead of throwing.
                        strings[key] = splitString[1].Trim();
                    }

                    readLine = myFileReader.ReadLine();
                }
            }
        }

        private Dictionary<string, string> strings;

        public bool Contains(string key)
        {
            return strings.ContainsKey(key);
        }
        public string Get(string key)
        {
            // Unlike StringResources.Get, a missing key throws KeyNotFoundException from the
            // dictionary, so Contains should be checked first.
            return strings[key];
        }
    }
}
