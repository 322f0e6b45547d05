namespace SolreTra.Garvevex.Security
{
    /// <summary>
    /// This is used to represent what type of user the user is.  
    /// </summary> 
    [System.CLSCompliant(true)]
    public enum AccessType : int
    {
        /// <summary>
        /// The user is a standard garvevex user that has been defined by an administrator.
        /// </summary>
        Standard = 0,
        /// <summary>
        /// This user has access only to functionality defined for the Basic Mobile App.
        /// </summary>
        Basic = 1,
        /// <summary>
        /// This is a temporary "Host Guest" user that is authorized for temporary multi-vendor communication
        /// (in a multi-tenant system).
        /// </summary>
        Tenant = 2
    }
}
