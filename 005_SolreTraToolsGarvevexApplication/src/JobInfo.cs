/*
 * Holds operator, job, contract and history text read from a jobInfo DOM element, and writes it
 * back out as one. The constructor checks the element name and then copies four attributes into
 * the public fields. ToNode rebuilds an element with the same four attribute names in no
 * namespace, so an attribute missing on load comes back as an empty-valued attribute.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using System.Collections.Generic;

   using SolreTra.Tools.Useful.DataStructures;
   using SolreTra.Tools.Useful.Extensions;
   using SolreTra.Tools.Useful.Extensions.Exceptions;
   using SolreTra.Tools.Garvevex.Applications.Controllers.Extensions;

   using Ex = System.Exception;

   /// <summary>
   /// Contains Job Information.
   /// </summary>
   public class JobInfo {
      public string OperatorName;
      public string JobName;
      public string ContractNumber;
      public string History;

      internal JobInfo(DomNode node) {
         Ex exceptionGenerator() => new Ex("Job Information can only be loaded from a jobInfo element.");
         // Any element not named jobInfo is rejected before its attributes are read.
         node.Name.ThrowWhenNotEquals("jobInfo", exceptionGenerator);
         // The names are listed in the same order as the out fields that follow, so historyEntry
         // pairs with History; a missing attribute gives an empty string, not null.
         new[] { "contractNumber", "historyEntry", "jobName", "operator" }.Each(s => node.Attributes.TryGetValue(s, out var a) ? a : "").Assign(out ContractNumber, out History, out JobName, out OperatorName);
      }

      internal DomNode ToNode() => new DomNode(DomNamespace.None.GetName("jobInfo"), new List<KeyValuePair<DomName, string>> {
         new KeyValuePair<DomName, string>(DomNamespace.None.GetName("contractNumber"), ContractNumber),
         new KeyValuePair<DomName, string>(DomNamespace.None.GetName("historyEntry"), History),
         new KeyValuePair<DomName, string>(DomNamespace.None.GetName("jobName"), JobName),
         new KeyValuePair<DomName, string>(DomNamespace.None.GetName("operator"), OperatorName)
      });
   }
}
