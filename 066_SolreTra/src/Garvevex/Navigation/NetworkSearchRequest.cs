using System;
using System.Collections.Generic;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Request class for network search.
   /// </summary>
   public class NetworkSearchRequest
   {
      /// <summary>
      /// Site name, can not be empty.
      /// </summary>
      public String SiteName { get; set; }

      /// <summary>
      /// Search keyword or part of it, can be empty.
      /// </summary>
      public String SearchKeyword { get; set; }

      /// <summary>
      /// List of space and equipment reference names, and their corresponding depth in 
      /// the current navigation tree, with the reference name of the object in the key 
      /// of the pair and depth in the value of the pair, default or zero for infinite 
      /// depth. It cannot be empty.
      /// </summary>
      public Dictionary<String, int> SpaceAndEquipments { get; set; }

      /// <summary>
      /// Empty list or a list of 2 reference names of two Application and Network Engine 
      /// objects (Building Networks) received through GetSiteTopology().
      /// </summary>
      public IList<String> BuildingNetworkObjects { get; set; }

      /// <summary>
      /// Empty list or list of equipment definitions for server side filtering.
      /// </summary>
      /// <example>VavBox</example>
      public IList<String> EquipmentDefinitions { get; set; }

      /// <summary>
      /// Empty list or a list of object type class IDs for server side filtering.
      /// </summary>
      public IList<ClassId> ObjectTypes { get; set; }

      /// <summary>
      /// Empty list or a list of user categories for server side filtering.
      /// </summary>
      /// <example>HVAC</example>
      public IList<String> UserCategories { get; set; }

      /// <summary>
      /// Gets or sets the maximum results, between 100 and 2000 inclusive.
      /// </summary>
      public int MaxResults { get; set; }
   }
}
