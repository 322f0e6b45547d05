using System;
using System.Collections.Generic;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Discovers Remote Field Devices on a Trunk
    /// </summary>
    public class DeviceDiscovery : Request<IEnumerable<DeviceDiscoveryResult>>
    {
        /// <summary>
        /// Creates a new <see cref="Request"/> providing all values.
        /// </summary>
        /// <param name="device">The device on which the trunk resides.</param>
        /// <param name="trunkNumber">The trunk number.</param>
        /// <param name="pollInterval">The poll interval.</param>
        public DeviceDiscovery(GarvevexDevice device, uint trunkNumber, int pollInterval)
        {
            // This assigns through the PollInterval setter, so a negative interval throws here as
            // well as on later sets.
            Device = device;
            TrunkNumber = trunkNumber;
            PollInterval = pollInterval;
        }

        /// <summary>
        /// Creates a new <see cref="Request"/> providing device and trunk number.
        /// </summary>
        /// <param name="device">The device on which the trunk resides.</param>
        /// <param name="trunkNumber">The trunk number.</param>
        public DeviceDiscovery(GarvevexDevice device, uint trunkNumber) : this(device, trunkNumber, 2000)
        {
        }

        /// <summary>
        /// Creates a new <see cref="Request"/> providing all values.
        /// </summary>
        /// <param name="device">The device on which the trunk resides.</param>
        /// <param name="trunkNumber">The trunk number.</param>
        /// <param name="pollInterval">The poll interval.</param>
        /// <param name="progress">Provides progress reports while performing device discovery.</param>
        public DeviceDiscovery(GarvevexDevice device, uint trunkNumber, int pollInterval, IProgress<DeviceDiscoveryResult> progress) : this(device, trunkNumber, pollInterval)
        {
            // Progress is null when one of the constructors without a progress argument is used.
            Progress = progress;
        }

        /// <summary>
        /// Creates a new <see cref="Request"/> providing device and trunk number.
        /// </summary>
        /// <param name="device">The device on which the trunk resides.</param>
        /// <param name="trunkNumber">The trunk number.</param>
        /// <param name="progress">Provides progress reports while performing device discovery.</param>
        public DeviceDiscovery(GarvevexDevice device, uint trunkNumber, IProgress<DeviceDiscoveryResult> progress) : this(device, trunkNumber, 2000, progress)
        {
        }

        /// <summary>
        /// Gets the device on which the trunk resides.
        /// </summary>
        public GarvevexDevice Device { get; }

        /// <summary>
        /// Get the trunk number.
        /// </summary>
        public uint TrunkNumber { get; }

        /// <summary>
        /// Gets the progress.
        /// </summary>
        public IProgress<DeviceDiscoveryResult> Progress { get; }

        /// <summary>
        /// Gets or sets the poll interval.
        /// </summary>
        public int PollInterval
        {
            get { return _PollInterval; }
            set
            {
                // Zero is accepted. Only negative values are rejected.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException($"Only non-negative values are accepted for {nameof(PollInterval)}");
                }
                _PollInterval = value;
            }
        }

        private int _PollInterval;
    }
}
