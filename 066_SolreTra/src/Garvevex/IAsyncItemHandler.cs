using System;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// Any method that is registered for iterating a list should implement this.
    /// </summary>
    /// <typeparam name="T">A datatype defining the type of item being iterated over.</typeparam>
    public interface IAsyncItemHandler<T>
    {
        /// <summary>
        /// A handler starts work on one item and finishes it through the callback and
        /// EndProcessItem.
        /// </summary>
        void BeginProcessItem(AsyncCallback itemCallback, T item);
        void EndProcessItem(IAsyncResult myContext);
    }
}
