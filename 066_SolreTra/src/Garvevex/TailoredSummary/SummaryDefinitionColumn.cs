/*
 * Describes one summary column (id, header, child item and attribute) and orders columns by
 * ColumnId, so sorting a collection of them yields ascending column ids.
 */
using System;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Class containing data on Column that summary query will be performed on
    /// </summary>
    public class SummaryDefinitionColumn : IComparable
    {
        public ushort ColumnId { get; private set; }
        public string HeaderName { get; private set; }
        public string ChildItem { get; private set; }
        public SummaryDefinitionAttribute Attribute { get; private set; }

        public SummaryDefinitionColumn(ushort columnId, string header, string childItem, SummaryDefinitionAttribute attribute)
        {
            ColumnId = columnId;
            HeaderName = header;
            ChildItem = childItem;
            Attribute = attribute;
        }

        /// <summary>
        /// Returns the comparison of the two ColumnId values; for example, columns 3 and 7 give a
        /// negative result. An argument of any other type fails the cast with InvalidCastException.
        /// </summary>
        public int CompareTo(object obj)
        {
            var c = (SummaryDefinitionColumn) obj;
            return ColumnId.CompareTo(c.ColumnId);
        }
    }
}
