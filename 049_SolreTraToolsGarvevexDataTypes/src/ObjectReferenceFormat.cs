namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// The forms of an <see cref="IObjectReference"/>.
    /// </summary>
    public enum ObjectReferenceFormat
    {
        /// <summary><see cref="BACoidReference"/>.</summary>
        BACoid,

        /// <summary><see cref="ExternalBACoidReference"/>.</summary>
        ExternalBACoid,

        /// <summary><see cref="FullyQualifiedReference"/>.</summary>
        FullyQualified,

        /// <summary><see cref="DataTypes.ObjectReference"/>.</summary>
        ObjectReference
    }
}
