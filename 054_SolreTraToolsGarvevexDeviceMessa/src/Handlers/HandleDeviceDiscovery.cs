/*
 * Runs MS/TP trunk discovery on a device through internal commands submitted on the bus. Work
 * resolves the command target, sends the start command, then alternates a delay with
 * PollDiscoveredList until the returned status is no longer 1. Each poll reports results not seen
 * before and merges them into _currentResults, which Work returns. If the loop ends by exception
 * while the status is still 1, the cancel command is sent.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    /// <summary>
    /// Handler for discovering devices on a device's MS/TP trunk.
    /// 
    /// This handler:
    ///   1. Issues StartDeviceDiscovery command
    ///   2. Polls GetDiscoveredList every PollInterval
    ///   3. Reports new discoveries via IProgress callback
    ///   4. Runs until the device reports that discovery is no longer running
    ///   5. Cancels discovery on the device if it is still running when the handler stops
    /// </summary>
    public partial class HandleDeviceDiscovery : RequestHandler<Adapter, DeviceDiscovery, IEnumerable<DeviceDiscoveryResult>>
    {
        /// <summary>
        /// Command codes for start, cancel and list, each sent with the trunk number as its only
        /// argument.
        /// </summary>
        private const uint _CctStartDeviceDiscovery           = 671;
        private const uint _CctCancelDeviceDiscovery          = 672;
        private const uint _CctGetDiscoveredList              = 673;

        private GarvevexObjectReference _discoveryCommandTarget;
        private IEnumerable<DeviceDiscoveryResult> _currentResults = new List<DeviceDiscoveryResult>();

        protected override async Task<IEnumerable<DeviceDiscoveryResult>> Work(CancellationToken cancellationToken)
        {
            // The trunk number is sent as an UnsignedShort, so values above 65535 are rejected
            // instead of being truncated by the cast.
            if (this.Request.TrunkNumber > 0xFFFF)
                throw new ArgumentOutOfRangeException("TrunkNumber");

            try
            {
                // Uses the request's device when set; otherwise the bus supplies the service
                // device, and an InvalidOperationException from that lookup becomes an
                // ArgumentException.
                _discoveryCommandTarget = this.Request.Device?.DeviceObject ?? await this.Bus.Submit(new GetServiceDevice());
            }
            catch (InvalidOperationException e)
            {
                throw new ArgumentException("DeviceDiscovery requires a specific Device to work with this Adapter.", e);
            }

            // Start device discovery on the device
            var startRequest = SendCommand.InternalCommand(_discoveryCommandTarget, _CctStartDeviceDiscovery, new IDataTypeValue[]
                {
                    new UnsignedShort((ushort)this.Request.TrunkNumber)
                });

            await this.Bus.Submit<IList<IDataTypeValue>>(startRequest, cancellationToken);

            // Starts at 1 so the loop runs at least once, and a throw before a final status still
            // triggers the cancel in the finally block.
            int retCode = 1;

            try
            {
                while (retCode == 1)
                {
                    // The delay comes first, so the first poll runs one PollInterval after the
                    // start.
                    await Task.Delay(this.Request.PollInterval, cancellationToken);

                    retCode = await this.PollDiscoveredList(cancellationToken);
                }

                return _currentResults;
            }
            finally
            {
                // Clean up discovery if still running
                if (retCode == 1)
                    this.CancelDeviceDiscovery();
            }
        }

        /// <summary>
        /// Takes the status from reply element 0 and the results from element 3, reports unseen
        /// entries, merges them in and returns the status.
        /// </summary>
        private async Task<int> PollDiscoveredList(CancellationToken cancellationToken)
        {
            var listRequest = SendCommand.InternalCommand(_discoveryCommandTarget, _CctGetDiscoveredList, new IDataTypeValue[]
                {
                    new UnsignedShort((ushort)this.Request.TrunkNumber)
                });

            IList<IDataTypeValue> reply = await this.Bus.Submit<IList<IDataTypeValue>>(listRequest, cancellationToken);

            int retCode = (int)Convert.ToEnumMember(reply[0]).Member;

            List discoveryValues = Convert.ToListDataType(reply[3]);
            // Except compares by DeviceDiscoveryResult equality, so entries already held, and
            // repeats within this reply, are dropped.
            var newDiscoveries = this.AssembleResults(discoveryValues).Except(_currentResults);

            // Logging and Progress reports happen only when a Progress callback is set, but the
            // merge below runs either way.
            if (this.Request.Progress != null && newDiscoveries.Count() > 0)
            {
                this.Log.LogInformation($"New devices discovered on device {this.Request.Device} trunk {this.Request.TrunkNumber}:");
                foreach (var result in newDiscoveries)
                {
                    this.Log.LogInformation($"New device discovered: Mac Address {result.MstpMacAddress}, Instance number {result.BACnetInstanceNumber}");
                    this.Request.Progress.Report(result);
                }
            }

            // Merge all discoveries in the retrieved list with any we have already discovered
            _currentResults = _currentResults.Union(newDiscoveries);

            return retCode;
        }

        private void CancelDeviceDiscovery()
        {
            // No cancellation token is passed, so a token that has already fired does not stop the
            // cancel; the submitted task is not awaited.
            var cancelRequest = SendCommand.InternalCommand(_discoveryCommandTarget, _CctCancelDeviceDiscovery, new IDataTypeValue[]
                {
                    new UnsignedShort((ushort)this.Request.TrunkNumber)
                });

            this.Bus.Submit<IList<IDataTypeValue>>(cancelRequest);
        }

        private IPAddress GenerateIPAddress(List list)
        {
            if (list.Count == 4)
                return new IPAddress(new byte[] {
                    (byte)Convert.ToUnsignedByte(list[0]),
                    (byte)Convert.ToUnsignedByte(list[1]),
                    (byte)Convert.ToUnsignedByte(list[2]),
                    (byte)Convert.ToUnsignedByte(list[3])
                });

            return null;
        }

        private IEnumerable<BACoid> GenerateBoxFlowList(IDataTypeValue boxFlowListData)
        {
            // A Null data value yields an empty sequence; anything else is converted to a list of
            // BACoid.
            if (boxFlowListData.GetType() != typeof(Null))
                return Convert.ChangeType<IList<BACoid>>(boxFlowListData);

            return Enumerable.Empty<BACoid>();
        }
    }
}
