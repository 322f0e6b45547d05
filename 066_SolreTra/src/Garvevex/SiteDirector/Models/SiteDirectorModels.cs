namespace SolreTra.Garvevex.SiteDirector.Models
{
    /// <summary>The site director's reply to an "I am alive" call (ISiteServices).</summary>
    public class SiteDirectorDetails
    {
    }

    /// <summary>The request of an "I am alive" call (ISiteServices).</summary>
    public class IamAliveRequestModel
    {
    }
}
