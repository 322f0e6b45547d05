/*
 * Holds a summary configuration: column definitions plus key data strings, copied at construction
 * and exposed only through read-only views.
 */
using System.Collections.Generic;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Class containing details of summary configuration
    /// </summary>
    public class SummaryDefinition
    {
        public IList<SummaryDefinitionColumn> Columns
        {
            get { return columns.AsReadOnly(); }
            // Copying keeps later changes to the caller's list out of this object; a null list
            // makes the List constructor throw ArgumentNullException.
            private set { columns = new List<SummaryDefinitionColumn>(value); }
        }
        public IList<string> KeyData
        {
            get { return keyData.AsReadOnly(); }
            private set { keyData = new List<string>(value); }
        }

        private List<SummaryDefinitionColumn> columns;
        private List<string> keyData;

        public SummaryDefinition(IList<SummaryDefinitionColumn> columns, IList<string> keyData)
        {
            Columns = columns;
            KeyData = keyData;
        }
    }
}
