/*
 * Serializable exception type that carries only a caller-supplied message.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using System;

   [Serializable]
   public class MissingClassCacheException : Exception {
      public MissingClassCacheException(string message) : base(message) { }
   }
}
