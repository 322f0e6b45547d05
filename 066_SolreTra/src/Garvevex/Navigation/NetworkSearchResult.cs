namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Response class for network search.  Each network search result corresponds to one 
   /// search request object. If there are multiple objects with the same criteria, then 
   /// the resultant matrix size can be multiplied to as many times as the search criteria.
   /// </summary>
   public class NetworkSearchResult
   {
      /// <summary>
      /// Identified object's reference name.
      /// </summary>
      public string ObjectReference { get; set; }

      /// <summary>
      /// User name if logged in, empty string if guest or anonymous user.
      /// </summary>
      public string UserName { get; set; }

      /// <summary>
      /// Item definition ID of the identified object.
      /// </summary>
      public int ItemDefinitionId { get; set; }

      /// <summary>
      /// Category ID of the identified object.
      /// </summary>
      public int ObjectCategoryId { get; set; }
   }
}
