using System;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Interface for a forwarder to send Trend objects, zipped, to other MIII 
    /// devices.
    /// </summary>
    public interface ITrendForwarder
    {
        /// <summary>
        /// The asynchronous start of forwarding.
        /// </summary>
        /// <param name="deviceHostName">The Host Name/IP of the device.
        /// </param>
        /// <param name="encodedTrendObjectList">Compressed list of Trend objects
        /// to be forwarded.
        /// </param>
        /// <param name="callersCallback">Callback given by caller.</param>
        /// <param name="callersState">Object given by the caller.</param>
        /// <returns>True if successfully started.</returns>
        IAsyncResult BeginForward(
            string deviceHostName,
            byte[] encodedTrendObjectList,
            AsyncCallback callersCallback,
            object callersState);

        /// <summary>
        /// The asynchronous end of forwarding.
        /// </summary>
        /// <param name="result">Result of the begin forward.</param>
        /// <returns>True if operation was successfully forwarded.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Naming",
            "CA1720:IdentifiersShouldNotContainTypeNames", 
            MessageId = "bool", 
            Justification = "Will be addressed in garvevex-harvester-service project.")]
        bool EndForward(IAsyncResult result);
    }
}
