namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using System; using System.Collections.Generic;
   using System.Runtime.Serialization;

   using SolreTra.Tools.Useful.Extensions;

   [Serializable]
   public class MissingDeviceModelsException : Exception {
      /// <summary>
      /// Never null after the public constructor, because a null argument becomes an empty array.
      /// </summary>
      private string[] missingModels;

      /// <summary>
      /// Gets an enumerable of the names of the missing models.
      /// </summary>
      public IEnumerable<string> MissingModels => missingModels.Wrap();

      /// <summary>
      /// Initializes a new instance of the <see cref="MissingDeviceModelsException"/> class.
      /// </summary>
      /// <param name="missingModels">The missing models.</param>
      public MissingDeviceModelsException(params string[] missingModels) : base("Missing one or more device models.") => this.missingModels = missingModels ?? new string[0];
      /// <summary>
      /// Restores the array under the same key that GetObjectData writes. The two names must match
      /// for deserialization to work.
      /// </summary>
      protected MissingDeviceModelsException(SerializationInfo info, StreamingContext context) : base(info, context) => missingModels = (string[])info.GetValue(nameof(missingModels), typeof(string[]));

      /// <summary>
      /// When overridden in a derived class, sets the <see cref="T:System.Runtime.Serialization.SerializationInfo" /> with information about the exception.
      /// </summary>
      /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> that holds the serialized object data about the exception being thrown.</param>
      /// <param name="context">The <see cref="T:System.Runtime.Serialization.StreamingContext" /> that contains contextual information about the source or destination.</param>
      /// <exception cref="T:System.ArgumentNullException">The <paramref name="info" /> parameter is a null reference (Nothing in Visual Basic).</exception>
      public override void GetObjectData(SerializationInfo info, StreamingContext context) {
         base.GetObjectData(info, context);
         // The base data is written first, then the model list is stored under the field name,
         // which the serialization constructor reads back.
         info.AddValue(nameof(missingModels), missingModels, typeof(string[]));
      }
   }
}
