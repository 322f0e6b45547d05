using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Summary Manager Reader Interface
    /// </summary>
    public interface ISummaryManagerReader
    {
        /// <summary>
        /// Read Summary Definition
        /// </summary>
        /// <param name="fqr">Fully Qualified Reference</param>
        /// <returns>Summary Definition</returns>
        SummaryDefinition ReadSummaryDefinition(string fqr);

        /// <summary>
        /// Build table row header
        /// </summary>
        /// <param name="fqr">Fully Qualified Reference</param>
        /// <param name="column">Summary definition column</param>
        /// <returns>Tailored Summary Cell</returns>
        TailoredSummaryCell BuildRowHeader(string fqr, SummaryDefinitionColumn column);

        /// <summary>
        /// Build data cell
        /// </summary>
        /// <param name="fqr">Fully Qualified Reference</param>
        /// <param name="column">Summary definition column</param>
        /// <param name="isFieldDevice">True is field device false otherwise</param>
        /// <param name="rowItemClass">Class Id of row item</param>
        /// <returns>Tailored Summary Cell</returns>
        TailoredSummaryCell BuildColumnCell(string fqr, SummaryDefinitionColumn column, bool isFieldDevice, ClassId rowItemClass);

        /// <summary>
        /// Build Key Data Cell
        /// </summary>
        /// <param name="fqr">Fully Qualified Reference</param>
        /// <returns>Tailored Summary Cell</returns>
        TailoredSummaryCell BuildKeyDataCell(string fqr);

        /// <summary>
        /// Is Field Device
        /// </summary>
        /// <param name="fqr">Fully Qualified Reference of the device</param>
        /// <returns>True of field device</returns>
        bool IsFieldDevice(string fqr);
    }
}
