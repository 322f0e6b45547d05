/*
 * Supplies two stateless helpers: one drops repeated list items while keeping first occurrences in
 * their original order, the other masks the password in a connection string so it can be logged.
 */
namespace SolreTra.Garvevex.GenericArchiving
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Linq;

    internal static class GeneralPurposeHelpers
    {
        /// <summary>
        /// Removes duplicate items in a list.
        /// </summary>
        public static List<T> RemoveDuplicates<T>(List<T> input)
        {
            // Null, empty and single-item lists come back as the same instance rather than a copy.
            if (input == null || input.Count <= 1)
            {
                return input;
            }

            var output = new List<T>(input.Count);
            foreach (var item in input)
            {
                // Contains uses the default equality for T, so only the first copy is kept; for
                // example [a, b, a, c] yields [a, b, c].
                if (!output.Contains(item))
                {
                    output.Add(item);
                }
            }

            return output;
        }

        /// <summary>
        /// Helpers to mask the database credentials that result in logging the connection string.
        /// </summary>
        /// <param name="connectionString">Including password formatted string.</param>
        /// <returns></returns>
        public static string MaskConnectionStringPasswordForLogging(string connectionString)
        {
            if (String.IsNullOrEmpty(connectionString))
            {
                return String.Empty;
            }

            try
            {
                DbConnectionStringBuilder csb = new DbConnectionStringBuilder();
                csb.ConnectionString = connectionString;
                // DbConnectionStringBuilder matches keys case-insensitively, so "Password" and
                // "PWD" are masked as well.
                if (csb.ContainsKey("password"))
                {
                    csb["password"] = "*****";
                }
                if (csb.ContainsKey("pwd"))
                {
                    csb["pwd"] = "*****";
                }

                // The string is rebuilt from the parsed keys, so its formatting can differ from
                // the input.
                return csb.ToString();
            }
            catch (Exception)
            {
                // A string the builder cannot parse gives an empty result instead of the unmasked
                // input.
                return String.Empty;
            }               
        }
    }
}
