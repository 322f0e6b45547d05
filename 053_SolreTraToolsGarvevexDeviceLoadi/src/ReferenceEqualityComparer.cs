using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace SolreTra.Tools.Garvevex.DeviceLoading.SABusProvisioning
{
    /// <summary>
    /// Compares by reference identity only, so two equal but distinct instances stay apart.
    /// </summary>
    internal sealed class ReferenceEqualityComparer<T> : IEqualityComparer<T> where T : class
    {
        public static ReferenceEqualityComparer<T> Instance { get; } = new ReferenceEqualityComparer<T>();

        public bool Equals(T x, T y) => ReferenceEquals(x, y);

        public int GetHashCode(T obj) => RuntimeHelpers.GetHashCode(obj);
    }
}
