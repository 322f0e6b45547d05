using SolreTra.Tools.Useful.Extensions;
using System;
using System.Runtime.Serialization;
using System.Text;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// An exception that holds sub-exceptions.  Used to aggregate multiple exceptions thrown during a single function call back to the caller.
    /// </summary>
    /// <inheritdoc />
    [Serializable]
    public class MultipleException : Exception
    {
        /// <summary>
        /// Gets a list of exceptions that were raised when this multiple exception was constructed.
        /// </summary>
        public IEnumerable<Exception> Exceptions => exceptions.Wrap();

        private Exception[] exceptions;

        #region Constructors

        /// <summary>
        /// Generates a multiple exception representing a collection of other exceptions.
        /// </summary>
        /// <param name="exceptions">The underlying exceptions to associate with this <see cref="MultipleException"/>.</param>
        public MultipleException(params Exception[] exceptions)
            : base(GenerateMessage(exceptions))
        {
            // The array is copied, so later changes to the caller's array do not affect the stored
            // exceptions. GenerateMessage has already run in the base call, so a null array throws
            // there first.
            this.exceptions = new Exception[exceptions.Length];
            Array.Copy(exceptions, this.exceptions, exceptions.Length);
        }

        #endregion // Constructors

        #region Serialization

        /// <inheritdoc />
        protected MultipleException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // "Count" and the index strings written by GetObjectData form the format; both sides
            // must change together.
            var length = info.GetInt32("Count");

            exceptions = new Exception[length];

            for (var i = 0; i < length; i++)
            {
                // The same AsString conversion must be used on both sides, otherwise the keys will
                // not match.
                exceptions[i] = (Exception)info.GetValue(i.AsString(), typeof(Exception));
            }
        }

        /// <inheritdoc />
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
            {
                throw new ArgumentNullException(nameof(info));
            }

            // A "Count" key is stored instead of the array itself, so each entry is serialized as
            // its own Exception.
            info.AddValue("Count", exceptions.Length);

            for (var i = 0; i < exceptions.Length; i++)
            {
                info.AddValue(i.AsString(), exceptions[i], typeof(Exception));
            }

            base.GetObjectData(info, context);
        }

        #endregion // Serialization

        private static string GenerateMessage(Exception[] exceptions)
        {
            var builder = new StringBuilder();
            var first = true;

            foreach (var exception in exceptions)
            {
                // Messages are joined with one blank line between them, with nothing before the
                // first or after the last; zero exceptions give an empty message.
                if (first) { first = false; }
                else
                {
                    builder.AppendLine();
                    builder.AppendLine();
                }

                // A null element would throw here while the base constructor arguments are being
                // built.
                builder.Append(exception.Message);
            }

            return builder.ToString();
        }
    }
}
