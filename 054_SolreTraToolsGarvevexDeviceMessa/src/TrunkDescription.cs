using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Describes a Trunk on a Garvevex Device
    /// </summary>
    public class TrunkDescription
    {
        /// <summary>
        /// Gets or sets <see cref="GarvevexDevice"/> representing the owning supervisor.
        /// </summary>
        public GarvevexDevice Supervisor { get; set; }

        /// <summary>
        /// Gets or sets <see cref="string"/> representing the integration class ID of the trunk.
        /// </summary>
        public string IntegrationClassId { get; set; }

        /// <summary>
        /// Gets or sets <see cref="string"/> representing the name of trunk on the supervisor.
        /// </summary>
        public string TrunkName { get; set; }

        /// <summary>
        /// Gets or sets <see cref="GarvevexObjectReference"/> representing the reference to the trunk on the supervisor.
        /// </summary>
        public GarvevexObjectReference TrunkReference { get; set; }

        /// <summary>
        /// Gets or sets <see cref="ushort"/> representing the number on the supervisor of the trunk.
        /// </summary>
        public ushort TrunkNumber { get; set; }

        /// <summary>
        /// Create new instance of <see cref="TrunkDescription"/>.
        /// </summary>
        /// <param name="supervisor">The supervisor of the trunk.</param>
        /// <param name="integrationClassId">Integration class id of trunk.</param>
        /// <param name="trunkName">Name of trunk on the supervisor.</param>
        /// <param name="trunkReference">Reference to trunk.</param>
        /// <param name="trunkNumber">Number of trunk on the supervisor.</param>
        public TrunkDescription(GarvevexDevice supervisor, string integrationClassId, string trunkName, GarvevexObjectReference trunkReference, ushort trunkNumber)
        {
            // The constructor rejects null for every reference-typed value. The public setters
            // have no such check. TrunkNumber is a ushort and can't be null.
            Supervisor = supervisor ?? throw new ArgumentNullException(nameof(supervisor));
            IntegrationClassId = integrationClassId ?? throw new ArgumentNullException(nameof(integrationClassId));
            TrunkName = trunkName ?? throw new ArgumentNullException(nameof(trunkName));
            TrunkReference = trunkReference ?? throw new ArgumentNullException(nameof(trunkReference));
            TrunkNumber = trunkNumber;
        }
    }
}
