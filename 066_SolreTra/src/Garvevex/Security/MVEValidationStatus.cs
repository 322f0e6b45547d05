namespace SolreTra.Garvevex.Security
{
    /// <summary>
    /// Possible results when attempting a login using MVE (User Logon) validation.
    /// </summary>
    public enum MVEValidationStatus
    {
        /// <summary>
        /// The validation was a success.
        /// </summary>
        Success = 0,

        /// <summary>
        /// The username was invalid and therefore the validation was unsuccessful.
        /// </summary>
        InvalidUsername = 1,

        /// <summary>
        /// The password was invalid and therefore the validation was unsuccessful.
        /// </summary>
        InvalidPassword = 2,

        /// <summary>
        /// There was some other reason that the validation was not successful.
        /// </summary>
        UnknownFailure = 3
    }
}
