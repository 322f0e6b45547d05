using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Tailored Summary Item Interface
    /// </summary>
    public interface ITailoredSummaryItem
    {
        /// <summary>
        /// Count
        /// </summary>
        /// <returns>Number of parents found</returns>
        int Count();

        /// <summary>
        /// Child Count
        /// </summary>
        /// <returns>Number of children (rows) matching the setTitle</returns>
        int ChildCount();

        /// <summary>
        /// Gets a value indicating whether this instance has error.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance has error; otherwise, <c>false</c>.
        /// </value>
        bool HasError { get; }

        /// <summary>
        /// Gets the error.
        /// </summary>
        /// <value>
        /// The error.
        /// </value>
        error Error { get; }
    }
}
