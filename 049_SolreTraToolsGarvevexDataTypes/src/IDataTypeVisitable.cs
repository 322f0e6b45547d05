namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A value that an <see cref="IDataTypeVisitor"/> can visit.
    /// </summary>
    public interface IDataTypeVisitable
    {
        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        void Accept(IDataTypeVisitor visitor);
    }
}
