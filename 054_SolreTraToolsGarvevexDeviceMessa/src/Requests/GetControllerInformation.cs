using System;
using System.Linq;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Requests information on the specified Remote Field Controller
    /// </summary>
    public class GetControllerInformation : Request<ControllerInformation>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GetControllerInformation"/> class.
        /// </summary>
        /// <param name="device">The device about which information is sought.</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="device"/> is <see langword="null" />.
        /// </exception>
        public GetControllerInformation(RemoteFieldDevice device)
        {
            Device = device ?? throw new ArgumentNullException(nameof(device));
        }

        /// <summary>
        /// Gets the device about which information is sought.
        /// </summary>
        public RemoteFieldDevice Device { get; }

        /// <summary>
        /// Gets or sets <see cref="ReadPropertyMultiple"/> representing any additional objects to read.
        /// Note that some values may be overwritten.
        /// </summary>
        public ReadPropertyMultiple AdditionalRead
        {
            get { return _AdditionalRead; }
            set
            {
                // AdditionalRead can't change once the request has been submitted.
                ThrowIfSubmitted();
                // Checking only the first key is enough because ReadPropertyMultiple keeps every
                // key on one device. For a null value the right side is null, so null is accepted
                // only when DevicePrefix is also null.
                if (Device.DevicePrefix != value?.Properties.Keys.FirstOrDefault()?.DeviceReference) 
                {
                    throw new ArgumentException($"{nameof(AdditionalRead)} must be a request to the same device as this object's device");
                }
                _AdditionalRead = value;
            }
        }

        /// <summary>
        /// Private backing field for <see cref="AdditionalRead"/>.
        /// </summary>
        private ReadPropertyMultiple _AdditionalRead;
    }
}
