namespace SolreTra.Tools.Packaging.Licensing
{
    /// <summary>
    /// ServiceUnavailable is distinct from NotPresent, so callers can tell an outage apart from a
    /// missing license.
    /// </summary>
    public enum LicenseQueryStatus
    {
        /// <summary>
        /// The license was valid.
        /// </summary>
        Licensed,

        /// <summary>
        /// The license existed, but was expired.
        /// </summary>
        Expired,

        /// <summary>
        /// No license with the specified name and type was found.
        /// </summary>
        NotPresent,

        /// <summary>
        /// The license source is currently unavailable for checking license status.
        /// </summary>
        ServiceUnavailable,

        /// <summary>
        /// The names a licence source of the APLT answers with; each is one of the states above.
        /// </summary>
        OK = Licensed,
        NotLicensed = NotPresent,
        NotRecognized = NotPresent,
        Unlicensed = NotPresent,
        LostLicense = Expired
    }
}
