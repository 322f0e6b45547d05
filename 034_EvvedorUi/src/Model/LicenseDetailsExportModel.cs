/*
 * Holds one export row as strings and turns it into a single CSV line. GroupItemIndex is the only
 * number and is turned into text at export time. The column order is set only by the array inside
 * ToCsv.
 */
namespace Evvedor.Ui.Model
{
    using System.Linq;

    /// <summary>
    /// One row of the license details CSV export.
    /// </summary>
    public class LicenseDetailsExportModel
    {
        public string Product { get; set; }

        public string Feature { get; set; }

        public string AmosOrderNumber { get; set; }

        public string SKU { get; set; }

        public string Group { get; set; }

        public int GroupItemIndex { get; set; }

        public string LicenseType { get; set; }

        public string ProductKey { get; set; }

        public string Source { get; set; }

        public string ActivationDate { get; set; }

        public string ActivationMethod { get; set; }

        public string DeactivationDate { get; set; }

        public string DeactivationMethod { get; set; }

        public string ExpirationDate { get; set; }

        public string ActivationId { get; set; }

        public string RevocationId { get; set; }

        public string EnvironmentId { get; set; }

        /// <summary>
        /// The row in the column order of the export header; a value with a comma or quote is quoted.
        /// </summary>
        public string ToCsv()
        {
            // Adding, removing or moving an entry here shifts every later column of the line.
            // GroupItemIndex is formatted with the current culture.
            string[] values =
            {
                Product, Feature, AmosOrderNumber, SKU, Group, GroupItemIndex.ToString(), LicenseType, ProductKey, Source,
                ActivationDate, ActivationMethod, DeactivationDate, DeactivationMethod, ExpirationDate, ActivationId, RevocationId, EnvironmentId
            };
            // Null becomes an empty field. A value with a comma or a quote is wrapped in quotes,
            // and each inner quote is doubled, so Pro, "Lite" is written as "Pro, ""Lite""". Any
            // other value is written as it is.
            return string.Join(",", values.Select(v => v != null && (v.Contains(",") || v.Contains("\"")) ? "\"" + v.Replace("\"", "\"\"") + "\"" : v ?? string.Empty));
        }
    }
}
