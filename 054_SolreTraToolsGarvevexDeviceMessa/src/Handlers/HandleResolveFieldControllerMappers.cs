/*
 * Resolves each requested mapper reference to the remote field controller it maps to. One read per
 * supervising device fetches every integration's object identifier and trunk number. Then one read
 * per integration fetches a remote address for all of its mappers. Class 343 integrations yield a
 * BACnet instance number, and any other class yields a byte MAC address for an MstpDevice.
 * Per-reference failures are stored as wrapped errors instead of thrown.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleResolveFieldControllerMappers : RequestHandler<Adapter, ResolveFieldControllerMappers, Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>>>
    {
        /// <summary>
        /// Decides the address kind: integrations of this class are read for InstanceNumberAttr,
        /// all others for JalberioMacAddressAttr.
        /// </summary>
        internal static readonly ClassId BACnetIntegrationClass = (ClassId)343;
        internal const uint ObjectIdentifierAttr = 75;
        internal const uint TrunkNumberAttr = 549;
        internal const uint JalberioMacAddressAttr = 2858;
        internal const uint InstanceNumberAttr = 32589;

        protected override async Task<Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>>> Work(CancellationToken cancellationToken)
        {
            Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>> result = new Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>>(Request.References.Length);

            // Mappers are grouped by Parent, and those groups by the parent's Supervisor, so each
            // outer key is a device and each inner key an integration.
            var integrations = Request.References.GroupBy(mapper => mapper.Parent).Select(ints => ints);
            var devices = integrations.GroupBy(integration => integration.Key.Supervisor).Select(devs => devs);
            foreach (var device in devices)
            {
                // Round trips are one per device plus one per integration that passes the checks;
                // for example, two devices with three integrations need at most five reads.
                ReadPropertyMultiple readOnIntegrations = new ReadPropertyMultiple();
                foreach (var integration in device)
                {
                    readOnIntegrations.Add(integration.Key, ObjectIdentifierAttr, TrunkNumberAttr);
                }

                var integrationData = await Bus.Submit(readOnIntegrations, cancellationToken);
                foreach (var integration in device)
                {
                    var data = integrationData.WrapAsType<BACoid>(integration.Key, ObjectIdentifierAttr, out var props);
                    // A missing or non-BACoid identifier, or no property block for the
                    // integration, gives every mapper of that integration the same error and skips
                    // its address read.
                    if (!data.HasValue || props == null)
                    {
                        Log.LogError("Did not receive acceptable Object Identifier for {Integration}", integration);
                        WithError(data, integration, result);
                        continue;
                    }

                    // Needed for class 343 integrations as well, since every MappedFieldController
                    // carries it; a failure here marks all of the integration's mappers.
                    DataWrapper<ushort> trunkNumber = props.WrapAsType<ushort>(TrunkNumberAttr);
                    if (!trunkNumber.HasValue)
                    {
                        Log.LogError("Did not receive acceptable Trunk Number for {Integration}", integration);
                        WithError(trunkNumber, integration, result);
                        continue;
                    }

                    bool isBACnetIntegration = data.Value.Class == BACnetIntegrationClass;
                    // Get remote addresses.
                    ReadPropertyMultiple remoteAddressRead = new ReadPropertyMultiple();
                    if (isBACnetIntegration)
                    {
                        foreach (var mapper in integration)
                        {
                            remoteAddressRead.Add(mapper, InstanceNumberAttr);
                        }
                    }
                    else
                    {
                        foreach (var mapper in integration)
                        {
                            remoteAddressRead.Add(mapper, JalberioMacAddressAttr);
                        }
                    }

                    // Exceptions from Submit are not caught anywhere in this method, so one failed
                    // read ends the whole request and discards results gathered so far.
                    ObjectDataContainer remoteAddresses = await Bus.Submit(remoteAddressRead, cancellationToken);
                    foreach (var mapper in integration)
                    {
                        RemoteFieldDevice remoteDev = null;
                        if (isBACnetIntegration)
                        {
                            DataWrapper<uint> deviceInstance = remoteAddresses.WrapAsType<uint>(mapper, InstanceNumberAttr);
                            // A missing instance number fails only this mapper; the integration's
                            // other mappers are still resolved.
                            if (!deviceInstance.HasValue)
                            {
                                Log.LogError("Did not receive Instance Number for {Mapper}", mapper);
                                result[mapper] = deviceInstance.RewrapError<MappedFieldController>();
                                continue;
                            }

                            remoteDev = new BACnetDevice(device.Key, deviceInstance.Value);
                        }
                        else
                        {
                            DataWrapper<byte> macAddress = remoteAddresses.WrapAsType<byte>(mapper, JalberioMacAddressAttr);
                            if (!macAddress.HasValue)
                            {
                                Log.LogError("Did not receive Mac Address for {Mapper}", mapper);
                                result[mapper] = macAddress.RewrapError<MappedFieldController>();
                                continue;
                            }

                            remoteDev = new MstpDevice(device.Key, trunkNumber.Value, macAddress.Value);
                        }

                        Log.LogInformation("'{Mapper}' remote address is '{RemoteAddress}'", mapper, remoteDev);
                        MappedFieldController attemptResult = new MappedFieldController(mapper, trunkNumber.Value, remoteDev);
                        result[mapper] = new DataWrapper<MappedFieldController>(attemptResult);
                        // Progress is reported only for successful mappers, after their entry is
                        // stored.
                        Request.Progress?.Report(attemptResult);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Stores one rewrapped error for each reference in the group, overwriting any earlier
        /// entry for the same reference.
        /// </summary>
        private static void WithError<T>(DataWrapper<T> wrapper, IEnumerable<GarvevexObjectReference> resultReferences, Dictionary<GarvevexObjectReference, DataWrapper<MappedFieldController>> result)
        {
            foreach (var reference in resultReferences)
            {
                result[reference] = wrapper.RewrapError<MappedFieldController>();
            }
        }
    }
}
