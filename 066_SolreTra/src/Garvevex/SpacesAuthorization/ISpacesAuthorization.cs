namespace SolreTra.Garvevex.SpacesAuthorization
{
    /// <summary>
    /// Interface defines user permission on a single space
    /// </summary>
    public interface ISpacesAuthorization
    {
        /// <summary>
        /// Gets or sets the Unique identifier of the user.
        /// </summary>
        int UserId { get; set; }

        /// <summary>
        /// Gets or sets the Unique identifier of the space.
        /// </summary>
        string SpaceIdentifier { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether access to the space is allowed.
        /// </summary>
        bool IsAllowed { get; set; }

        /// <summary>
        /// Gets or sets the name of the user that created the record.
        /// </summary>
        string AddedBy { get; set; }
    }
}
