/*
 * Builds a ControllerInformation for a device from one internal bus command, then fills in the
 * rest with a property read. The command's reply is a positional list. Its length and last element
 * decide which fields it carries and which properties the second read must request. If the command
 * fails with one of two error codes, a single property read of the device object stands in, and
 * the method returns early with fewer fields. CombineReadPropertyMultiple merges the handler's
 * read with the caller's AdditionalRead so both go out in one submission.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleGetControllerInformation : RequestHandler<Adapter, GetControllerInformation, ControllerInformation>
    {
        protected override async Task<ControllerInformation> Work(CancellationToken cancellationToken)
        {
            // The trunk number is sent as an UnsignedShort, so a value above 65535 is rejected
            // here, before anything reaches the bus, rather than truncated by the cast below.
            if (Request.Device.TrunkNumber > ushort.MaxValue)
            {
                throw new ArgumentOutOfRangeException(nameof(Request.Device));
            }

            SendCommand cmdRead = SendCommand.InternalCommand(
                Request.Device.DeviceObject,
                678u,
                new UnsignedShort((ushort)Request.Device.TrunkNumber)
            );

            ControllerInformation basicResult;
            IList<IDataTypeValue> cmdResult;
            try
            {
                cmdResult = await Bus.Submit(cmdRead, cancellationToken);
            }
            catch (CommandFailedException ex)
            {
                // Only these two error codes fall back to reading properties; any other command
                // failure reaches the caller unchanged.
                if (ex.ErrorCode != 0x851D && ex.ErrorCode != 0x19A)
                {
                    throw;
                }

                Log.LogInformation("Could not retrieve controller information by command, but device may be online, " +
                    "trying to read parameters instead to get bare minimum");

                ReadPropertyMultiple backup = new ReadPropertyMultiple(
                        Request.Device.DeviceObject,
                        44u,
                        (uint)PropertyId.PROP_MODEL_NAME,
                        847u,
                        884u);
                ObjectDataContainer backupRead = await Bus.Submit(backup, cancellationToken);
                try
                {
                    PropertyValueContainer obj = backupRead[Request.Device.DeviceObject];
                    EnumMember? status = null;
                    // Only the member is kept and re-tagged with the JalberioSystemStatus enum
                    // set; if 847 is absent or not an EnumMember, RawJalberioSystemStatus stays
                    // null.
                    if (obj.TryGetValue(847u, out IDataTypeValue statusValue)
                        && statusValue is EnumMember enumMember)
                    {
                        status = new EnumMember(EnumSetId.JalberioSystemStatus, enumMember.Member);
                    }

                    obj.TryGetValue(44u, out IDataTypeValue description);
                    obj.TryGetValue((uint)PropertyId.PROP_MODEL_NAME, out IDataTypeValue name);
                    obj.TryGetValue(884u, out IDataTypeValue revision);
                    // Absent properties become null fields. This return skips the supplemental
                    // read, so Request.AdditionalRead is not sent and AdditionalReadResult is not
                    // assigned on this path.
                    return new ControllerInformation(Request.Device, name?.ToString())
                    {
                        FixedBootVersion = revision?.ToString(),
                        FirmwareVersion = description?.ToString(),
                        RawJalberioSystemStatus = status
                    };
                }
                catch (NoDataException nx)
                {
                    // Reached when the reply has no entry for the device object; the raw container
                    // travels with the wrapped exception.
                    throw new UnexpectedDataException(backupRead, nx);
                }
            }

            // Set when the reply is too short to carry the version and bus-mode fields, so they
            // are read as properties instead.
            bool getSAVersions = false;
            // The model name is always requested; either one FC-branch property or three SA
            // properties may be appended later.
            List<uint> properties = new List<uint>(5)
            {
                (uint)PropertyId.PROP_MODEL_NAME
            };

            // 575 - FECO Type
            RemoteFieldObjectReference protocolRef = new RemoteFieldObjectReference(Request.Device, new BACoid((ClassId)575, 1));
            // Used only to look up a model name when the supplemental read returns none.
            uint model = 0xFF;

            try
            {
                // Every index and cast here assumes the reply layout; a short list or a wrong
                // element type throws, and the catch below turns that into UnexpectedDataException
                // carrying the raw reply.
                EnumMember status = (EnumMember)cmdResult[15];
                basicResult = new ControllerInformation(Request.Device, new EnumMember(EnumSetId.JalberioSystemStatus, status.Member));
                basicResult.DeviceObjectName = cmdResult[0].ToString();
                basicResult.DeviceObjectDescription = cmdResult[1].ToString();

                model = cmdResult[2].ChangeType<uint>();

                basicResult.FirmwareVersion = cmdResult[3].ToString();
                basicResult.FixedBootVersion = cmdResult[4].ToString();
                basicResult.StartupCodeVersion = cmdResult[5].ToString();
                basicResult.ApplicationSystemName = cmdResult[6].ToString();
                basicResult.BACoid = cmdResult[10] as BACoid;

                // With 16 or fewer items the versions come from properties; with 17 to 21 items
                // the radio code version is added but the property read is still needed; with more
                // than 21 items the rest is inline.
                if (cmdResult.Count > 16)
                {
                    basicResult.RadioCodeVersion = cmdResult[16].ToString();
                    if (cmdResult.Count > 21)
                    {
                        // SA bus is native.
                        if (!(cmdResult[cmdResult.Count - 1] is EnumMember busMode) || busMode.Member == 1)
                        {
                            // Taken when the last element is not an EnumMember or its member is 1:
                            // the controller number is at index 21, and the four version fields at
                            // 27 to 30 are read only when the list has more than 27 items.
                            basicResult.ControllerNumber = cmdResult[21].ChangeType<uint>();

                            if (cmdResult.Count > 27)
                            {
                                basicResult.AcsVersion = cmdResult[27].ChangeType<uint>();
                                basicResult.DmcsVersion = cmdResult[28].ChangeType<uint>();
                                basicResult.ApplicationStandardVersion = cmdResult[29].ToString();
                                basicResult.BusMode = cmdResult[30].ChangeType<FieldControllerBusMode>();
                            }
                        }
                        // FC bus is native.
                        else
                        {
                            // Here the version fields sit at 21 to 24 and the reply has no
                            // controller number, so 6056 is added to the supplemental read to
                            // fetch it.
                            basicResult.AcsVersion = cmdResult[21].ChangeType<uint>();
                            basicResult.DmcsVersion = cmdResult[22].ChangeType<uint>();
                            basicResult.ApplicationStandardVersion = cmdResult[23].ToString();
                            basicResult.BusMode = cmdResult[24].ChangeType<FieldControllerBusMode>();
                            properties.Add(6056u);
                        }
                    }
                    else
                    {
                        getSAVersions = true;
                    }
                }
                else
                {
                    getSAVersions = true;
                }
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(cmdResult, ex);
            }

            ReadPropertyMultiple additionalProps = new ReadPropertyMultiple();
            if (getSAVersions)
            {
                properties.Add(4128u);
                properties.Add(4129u);
                properties.Add(4400u);
            }

            additionalProps.Add(Request.Device.DeviceObject, properties);
            if (getSAVersions)
            {
                additionalProps.Add(protocolRef, 3671u);
            }

            try
            {
                // The handler's read and Request.AdditionalRead go out together; any failure from
                // here on is only logged, and the fields already set from the command are still
                // returned.
                ObjectDataContainer supplemental = await Bus.Submit(CombineReadPropertyMultiple(additionalProps, Request.AdditionalRead), cancellationToken);
                PropertyValueContainer target = supplemental[Request.Device.DeviceObject];

                // This will be in each case, throw NoDataException if ever empty.
                basicResult.AdditionalReadResult = supplemental;

                // A model name read from the device wins; otherwise the model number from index 2
                // is looked up in FieldControllerModelNameSet, and with no match ModelName is left
                // untouched.
                if (target.TryGetValue((uint)PropertyId.PROP_MODEL_NAME, out IDataTypeValue raw))
                {
                    basicResult.ModelName = target[(uint)PropertyId.PROP_MODEL_NAME].ToString();
                }
                else if (FieldControllerModelNameSet.ModelNames.TryGetValue(model, out var name))
                {
                    basicResult.ModelName = name;
                }

                if (getSAVersions)
                {
                    if (target.TryGetValue(4128u, out raw))
                    {
                        basicResult.AcsVersion = raw.ChangeType<uint>();
                    }

                    if (target.TryGetValue(4129u, out raw))
                    {
                        basicResult.DmcsVersion = raw.ChangeType<uint>();
                    }

                    if (target.TryGetValue(4400u, out raw))
                    {
                        basicResult.BusMode = raw.ChangeType<FieldControllerBusMode>();
                    }

                    // Property 3671 was requested on the FECO-type object, not the device object,
                    // so it is looked up under protocolRef.
                    if (supplemental.TryGetProperties(protocolRef, out PropertyValueContainer bac)
                        && bac.TryGetValue(3671u, out raw))
                    {
                        basicResult.ApplicationStandardVersion = raw.ToString();
                    }
                }

                // Found when the FC branch requested it, or when the caller's AdditionalRead asked
                // the device object for the same property.
                if (target.TryGetValue(6056u, out raw))
                {
                    basicResult.ControllerNumber = raw.ChangeType<uint>();
                }
            }
            catch (Exception ex)
            {
                Log.LogWarning(ex, "Exception while processing supplemental read");
            }

            return basicResult;
        }

        /// <summary>
        /// Merges two reads by object reference; a null read2 returns read1 itself. Example: read1
        /// {dev: [A, B]} and read2 {dev: [B, C], x: [D]} give {dev: [A, B, C], x: [D]}, with
        /// read1's objects first.
        /// </summary>
        private ReadPropertyMultiple CombineReadPropertyMultiple(ReadPropertyMultiple read1, ReadPropertyMultiple read2)
        {
            // Don't do anything if the second one is actually null.
            if (read2 == null)
            {
                return read1;
            }

            ReadPropertyMultiple result = new ReadPropertyMultiple();
            foreach (var kvp in read1.Properties)
            {
                if (read2.Properties.TryGetValue(kvp.Key, out var vals))
                {
                    result.Add(kvp.Key, kvp.Value.Union(vals).Distinct());
                }
                else
                {
                    result.Add(kvp.Key, kvp.Value);
                }
            }

            foreach (var kvp in read2.Properties)
            {
                if (!read1.Properties.ContainsKey(kvp.Key))
                {
                    result.Add(kvp.Key, kvp.Value);
                }
            }

            return result;
        }
    }
}
