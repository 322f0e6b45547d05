using System;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// This delegate is used by the AsyncEnumerator when an item cannot be processed.
    /// </summary>
    /// <typeparam name="T">The data type of the item that was owned by the enumerator.</typeparam>
    /// <param name="item">An instance of <typeparamref name="T"/> representing the item being processed by the enumerator.</param>
    /// <param name="e">An instance of <see cref="System.Exception"/> representing the reason the item could not be processed.</param>
    public delegate void AsyncEnumeratorExceptionCallback<T>(T item, Exception e);
}
