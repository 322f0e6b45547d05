namespace SolreTra.Garvevex.DataAccess.Communication
{
    /// <summary>How a login to a supervisor is checked: by a local or a domain account.</summary>
    public enum LoginScheme
    {
        Undefined,
        Local,
        Domain,
    }
}
