namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System.Collections.Generic;

    /// <summary>
    /// Object that can have point mapping envelope data routed to it
    /// </summary>
    public class MappedFieldController
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="mapper">Where to read mappings from and what device to report.</param>
        /// <param name="trunkNumber">The trunk number from the reporting device to reach this device.</param>
        /// <param name="remoteDevice">The remote device to which updates go</param>
        public MappedFieldController(GarvevexObjectReference mapper, uint trunkNumber, RemoteFieldDevice remoteDevice)
        {
            // The mapper's supervisor becomes the remote device's supervisor, so it must be
            // present first.
            this.MapperReference = mapper ?? throw new System.ArgumentNullException("mapper");
            if (remoteDevice == null) throw new System.ArgumentNullException("remoteDevice");

            // Replaces any supervisor and trunk the remote device already had with the mapper's
            // supervisor and this trunk.
            this.RemoteDevice = remoteDevice.WithSupervisor(mapper.Supervisor, trunkNumber);
        }

        /// <summary>
        /// Where to read mapping configuration from, so that updates to names don't have to be made to the field device and its workbench info.
        /// </summary>
        public GarvevexObjectReference MapperReference { get; }

        /// <summary>
        /// A fastpath Device object for us in remote calls by default (may be different than BACnet Name, which is different than Garvevex name, which is different from HTTP name, which may be different than fastpath name...)
        /// </summary>
        public RemoteFieldDevice RemoteDevice { get; }

        public override bool Equals(object obj)
        {
            if (!(obj is MappedFieldController other)) return false;
            // Two controllers are equal only when both the mapper and the re-supervised remote
            // device match.
            return EqualityComparer<GarvevexObjectReference>.Default.Equals(this.MapperReference, other.MapperReference) &&
                   EqualityComparer<RemoteFieldDevice>.Default.Equals(this.RemoteDevice, other.RemoteDevice);
        }

        public override int GetHashCode()
        {
            var hashCode = -785980979;
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexObjectReference>.Default.GetHashCode(this.MapperReference);
            hashCode = hashCode * -1521134295 + EqualityComparer<RemoteFieldDevice>.Default.GetHashCode(this.RemoteDevice);
            return hashCode;
        }
    }
}
