namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using System;

   /// <summary>
   /// A class to encapsulate the caching and retrieving value of another class where the value is derived from the
   /// contents of a document which must be loaded.
   /// </summary>
   /// <typeparam name="T">The type to store.</typeparam>
   /// <typeparam name="K">The type to retrieve.</typeparam>
   public class LazyCache<T, K> {
      private bool read;
      private Func<T> load;
      private Func<T, K> retrieve;
      private T value;

      /// <summary>
      /// Returns the cached value.
      /// </summary>
      public K Value {
         get {
            // Loads at most once per instance. After the first read, the load delegate is dropped
            // so whatever it captured can be released. Retrieve still runs on every access.
            if (!read) {
               // If load throws, read stays false and load is kept, so the next access tries the
               // load again.
               value = load();
               load = null;
               read = true;
            }
            // Retrieve is not cached, so any work it does is repeated on every read of Value.
            return retrieve(value);
         }
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="LazyCache{T, K}"/> class.
      /// </summary>
      /// <param name="loadFunction">The load function.</param>
      /// <param name="retrieveFunction">The retrieve function.</param>
      public LazyCache(Func<T> loadFunction, Func<T, K> retrieveFunction) {
         load = loadFunction;
         retrieve = retrieveFunction;
      }

      /// <summary>
      /// Performs an implicit conversion from <see cref="LazyCache{T, K}"/> to <typeparamref name="K"/>,
      /// returning the actual value.
      /// </summary>
      /// <param name="cached">The cached.</param>
      /// <returns>
      /// The result of the conversion.
      /// </returns>
      public static implicit operator K(LazyCache<T, K> cached) => cached.Value;
   }

   /// <summary>
   /// A class to encapsulate the caching and retrieving value of another class where the value is derived from the
   /// contents of a document which must be loaded.
   /// </summary>
   /// <typeparam name="T">The type to store and retrieve.</typeparam>
   public class LazyCache<T> : LazyCache<T, T> {
      /// <summary>
      /// Initializes a new instance of the <see cref="LazyCache{T}"/> class.
      /// </summary>
      /// <param name="loadFunction">The load function.</param>
      /// <param name="retrieveFunction">The retrieve function.</param>
      public LazyCache(Func<T> loadFunction, Func<T, T> retrieveFunction) : base(loadFunction, retrieveFunction) { }

      /// <summary>
      /// The identity retrieve makes Value return the loaded value unchanged.
      /// </summary>
      public LazyCache(Func<T> loadFunction) : base(loadFunction, x => x) { }
   }
}
