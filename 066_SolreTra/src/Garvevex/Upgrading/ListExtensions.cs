using System.Collections.Generic;

namespace SolreTra.Garvevex.Upgrading
{
    public static class ListExtensions
    {
        /// <summary>The list without repeated entries in first-seen order.</summary>
        public static List<string> RemoveDuplicates(this List<string> list)
        {
            var seen = new HashSet<string>();
            return list.FindAll(seen.Add);
        }
    }
}
