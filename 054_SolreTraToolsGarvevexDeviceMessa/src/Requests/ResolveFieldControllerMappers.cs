using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Used to determine the Remote Field Device you are talking to.
    /// </summary>
    public class ResolveFieldControllerMappers : Request<Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>>>
    {
        /// <summary>
        /// Initialize a new instance of the <see cref="ResolveFieldControllerMappers"/> class.
        /// </summary>
        /// <param name="references">The references to the Field Controller Mappers.</param>
        public ResolveFieldControllerMappers(params GarvevexObjectReference[] references)
        {
            // This rejects a null array. A null element is caught separately below.
            if (references == null)
            {
                throw new ArgumentNullException(nameof(references));
            }

            foreach (var reference in references)
            {
                if (reference == null)
                {
                    throw new ArgumentException($"At least one reference is null", nameof(references));
                }

                // Each reference must have a Depth of exactly 2 to count as a field controller
                // mapper reference.
                if (reference.Depth != 2)
                {
                    throw new ArgumentException($"At least one reference appaers not to be a FQR of a field controller mapper");
                }
            }

            // The array is stored as given, after every element has passed both checks.
            References = references;
        }

        /// <summary>
        /// Initialize a new instance of the <see cref="ResolveFieldControllerMappers"/> class.
        /// </summary>
        /// <param name="references">The references to the Field Controller Mappers.</param>
        public ResolveFieldControllerMappers(IEnumerable<GarvevexObjectReference> references) : this(references.ToArray())
        {
        }

        /// <summary>
        /// Initialize a new instance of the <see cref="ResolveFieldControllerMappers"/> class.
        /// </summary>
        /// <param name="progress">The provider for progress updates</param>
        /// <param name="references">The references to the Field Controller Mappers.</param>
        public ResolveFieldControllerMappers(IProgress<MappedFieldController> progress, params GarvevexObjectReference[] references) : this(references)
        {
            // Progress stays null when one of the constructors without progress is used.
            Progress = progress;

        }

        /// <summary>
        /// Initialize a new instance of the <see cref="ResolveFieldControllerMappers"/> class.
        /// </summary>
        /// <param name="progress">The provider for progress updates</param>
        /// <param name="references">The references to the Field Controller Mappers.</param>
        public ResolveFieldControllerMappers (IProgress<MappedFieldController> progress, IEnumerable<GarvevexObjectReference> references) : this(progress, references.ToArray())
        {
        }

        /// <summary>
        /// Gets the referneces to the field controller mappers.
        /// </summary>
        public GarvevexObjectReference [] References { get; }

        /// <summary>
        /// Gets the <see cref="IProgress{MappedFieldController}"/> that will provide updates after <see cref="MappedFieldController"/>
        /// is determined for <see cref="References"/>
        /// <para>
        /// <b>Warning</b> This can fire on any thread that is currently executing <see cref="RequestProcessor.Process{T}(T)"/>
        /// </para>
        /// </summary>
        public IProgress<MappedFieldController> Progress { get; }
    }
}
