using System;

namespace SolreTra.Tools.Useful.Algorithms {
    /// <summary>
    /// Binary searches over any source reachable by index through a callback, with no array or list
    /// required.
    /// </summary>
    public static class BinarySearch {
        /// <summary>
        /// Performs a "standard" sorted binary search on the sorted list, and returns the index of the target item
        /// if it is present within the list. If the item is not present in the list, then the return value is the
        /// bitwise compliment that represents the index of the first  element that is larger than the item requested.
        /// </summary>
        /// <typeparam name="T">The type of the item in the list.</typeparam>
        /// <typeparam name="K">The type of the value used to identify the found item.</typeparam>
        /// <param name="value">The value used by the comparer to find the list item.</param>
        /// <param name="count">The number of items in the list.</param>
        /// <param name="getItemCallback">A function that takes the index of the object you want and returns it.</param>
        /// <param name="comparer">A function that compares an item in the list to the value that should be found.</param>
        /// <param name="result">The found item if the method returns a non-negative value.</param>
        /// <returns>
        /// The index of the item found. If no item is found that matches, the return will be negative, and the
        /// bitwise inverse of that value will correspond to the first item in the list that is larger than
        /// what we're searching for.
        /// </returns>
        public static int Find<T, K>(K value, int count, Func<int, T> getItemCallback,
            Func<K, T, int> comparer, out T result) {
            return Find(value, 0, count, getItemCallback, comparer, out result);
        }

        /// <summary>
        /// Performs a "standard" sorted binary search on the sorted list within the specified range, and returns
        /// the index of the target item if it is present within the list. If the item is not present in the list,
        /// then the return value is the bitwise compliment that represents the index of the first element that
        /// is larger than the item requested.
        /// </summary>
        /// <typeparam name="T">The type of the item in the list.</typeparam>
        /// <typeparam name="K">The type of the value used to identify the found item.</typeparam>
        /// <param name="value">The value used by the comparer to find the list item.</param>
        /// <param name="startIndex">The starting index to start the search from.</param>
        /// <param name="count">The number of items in the list.</param>
        /// <param name="getItemCallback">A function that takes the index of the object you want and returns it.</param>
        /// <param name="comparer">A function that compares an item in the list to the value that should be found.</param>
        /// <param name="result">The found item if the method returns a non-negative value.</param>
        /// <returns>
        /// The index of the item found. If no item is found that matches, the return will be negative, and the
        /// bitwise inverse of that value will correspond to the first item in the list that is larger than
        /// what we're searching for.
        /// </returns>
        public static int Find<T, K>(K value, int startIndex, int count, Func<int, T> getItemCallback,
            Func<K, T, int> comparer, out T result) {
            // Binds the search value into a one-argument comparer for the overload that does the
            // actual search.
            return Find(startIndex, count, getItemCallback, (T t) => comparer(value, t), out result);
        }

        /// <summary>
        /// Performs a "standard" sorted binary search on the sorted list defined by the callback, and returns the
        /// index of the target item if it is present within the list. If the item is not present in the list, then
        /// the return value is the bitwise compliment that represents the index of the first element that is larger
        /// than the item requested.
        /// </summary>
        /// <typeparam name="T">The type of the item in the list.</typeparam>
        /// <param name="count">The number of items in the list.</param>
        /// <param name="getItemCallback">A function that takes the index of the object you want and returns it.</param>
        /// <param name="comparer">A function that compares an item in the list to the value that should be found.</param>
        /// <param name="result">The found item if the method returns a non-negative value.</param>
        /// <returns>
        /// The index of the item found. If no item is found that matches, the return will be negative, and the
        /// bitwise inverse of that value will correspond to the first item in the list that is larger than
        /// what we're searching for.
        /// </returns>
        public static int Find<T>(int count, Func<int, T> getItemCallback,
            Func<T, int> comparer, out T result) {
            return Find(0, count, getItemCallback, comparer, out result);
        }

        /// <summary>
        /// Performs a "standard" sorted binary search on the sorted list defined by the callback within the
        /// specified range, and returns the index of the target item if it is present within the list. If
        /// the item is not present in the list, then the return value is the bitwise compliment that represents
        /// the index of the first element that is larger than the item requested.
        /// </summary>
        /// <typeparam name="T">The type of the item in the list.</typeparam>
        /// <param name="startIndex">The starting index to start the search from.</param>
        /// <param name="count">The number of items in the list.</param>
        /// <param name="getItemCallback">A function that takes the index of the object you want and returns it.</param>
        /// <param name="comparer">A function that compares an item in the list to the value that should be found.</param>
        /// <param name="result">The found item if the method returns a non-negative value.</param>
        /// <returns>
        /// The index of the item found. If no item is found that matches, the return will be negative, and the
        /// bitwise inverse of that value will correspond to the first item in the list that is larger than
        /// what we're searching for.
        /// </returns>
        public static int Find<T>(int startIndex, int count, Func<int, T> getItemCallback,
            Func<T, int> comparer, out T result) {
            // The range is inclusive, from startIndex to startIndex + count - 1. With count 0, max
            // < min, so the search returns ~startIndex at once without calling the callback.
            int min = startIndex;
            int max = startIndex + count - 1;

            while(true) {
                int mid = (min + max) / 2;
                if(min > max) {
                    result = default;
                    // ~min is the insertion point. Example: searching 5 in [1, 3, 7] ends with min
                    // = 2 and returns ~2 = -3.
                    return ~min;
                }

                T item = getItemCallback(mid);
                // The comparer returns the sign of (target compared with item): negative searches
                // left, positive searches right. When several items compare equal, any one of them
                // may be returned.
                int value = comparer(item);
                if(value < 0)
                    max = mid - 1;
                else if(value > 0)
                    min = mid + 1;
                else {
                    result = item;
                    return mid;
                }
            }
        }
    }
}
