using System;
using System.Collections.Generic;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Request the status of the SA Bus from <see cref="Device"/>.
    /// </summary>
    public class GetSABusStatus : Request<IEnumerable<SubordinateDeviceStatus>>
    {
        /// <summary>
        /// Create new instance of <see cref="GetSABusStatus"/>.
        /// </summary>
        /// <param name="device">The owner device.</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="device"/> is <see langword="null" />.
        /// </exception>
        public GetSABusStatus(AbstractDevice device)
        {
            // The owner device is required. The request has no target without it.
            Device = device ?? throw new ArgumentNullException(nameof(device));
        }

        /// <summary>
        /// The owner device.
        /// </summary>
        public AbstractDevice Device { get; }
    }
}
