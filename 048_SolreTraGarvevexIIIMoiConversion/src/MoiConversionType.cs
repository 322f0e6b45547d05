namespace SolreTra.GarvevexIII.MoiConversions
{
    /// <summary>
    /// For the conversion type to use when creating a MOI
    /// </summary>
    public enum MoiConversionType
    {
        /// <summary>
        /// create a new MOI.
        /// </summary>
        Create,
        /// <summary>
        /// to update an existing MOI.
        /// </summary>
        Change,
        /// <summary>
        /// to delete an existing MOI.
        /// </summary>
        Delete
    }
}
