using System;

namespace SolreTra.Garvevex
{
    /// <summary>
    ///     Use the value of NOTHING when you require a value of a type, but the caller does not supply the value and you do
    ///     not require
    ///     a real value.
    /// </summary>
    [CLSCompliant(true)]
    public sealed class Nothing
    {
        /// <summary>
        /// Private, so Value stays the only instance that can exist.
        /// </summary>
        private Nothing()
        {
        }

        public static readonly Nothing Value = new Nothing();
    }
}
