using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Useful.Extensions.Exceptions
{
    /// <summary>
    /// An exception class that describes collisions that occurs during <see cref="DirectoryExtensions.CopyToDirectory(System.IO.DirectoryInfo, System.IO.DirectoryInfo, bool, bool, string)"/>.
    /// </summary>
    /// <inheritdoc />
    public class DirectoryCopyCollisionException : Exception
    {
        /// <summary>
        /// The collisions that occurred.
        /// </summary>
        public IEnumerable<string> CollisionFilePaths { get; }

        /// <summary>
        /// Creates a new <see cref="DirectoryCopyCollisionException"/> with the given <paramref name="collisionFilePaths"/>.
        /// </summary>
        /// <param name="collisionFilePaths">The paths of the files that conflicted during <see cref="DirectoryExtensions.CopyToDirectory(System.IO.DirectoryInfo, System.IO.DirectoryInfo, bool, bool, string)"/>.</param>
        /// <exception cref="ArgumentNullException">Thrown when the argument <paramref name="collisionFilePaths"/> is null.</exception>
        public DirectoryCopyCollisionException(IEnumerable<string> collisionFilePaths)
            : base($"File collisions detected: {collisionFilePaths.Count()} total.")
        {
            // Count() above runs through collisionFilePaths once to build the message, so a null
            // argument throws there, before this line, and a lazy sequence is enumerated more than
            // once.
            CollisionFilePaths = collisionFilePaths.Wrap();
        }
    }
}
