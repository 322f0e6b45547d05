namespace SolreTra.Garvevex.Security
{
    /// <summary>
    /// An interface representing the user.
    /// </summary>
    internal interface IUser
    {
        /// <summary>
        /// An id for the user.
        /// </summary>
        int Id { get; }

        /// <summary>
        /// The name of the user, not including the domain.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// True if the account is disabled.
        /// </summary>
        bool AccountDisabled { get; }

        /// <summary>
        /// The access type of the user.
        /// </summary>
        ushort AccessType { get; }
    }
}
