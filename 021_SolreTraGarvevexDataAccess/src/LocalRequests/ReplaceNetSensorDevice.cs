/*
 * Wraps one configuration (Caf) that is checked before saving and searched for a legacy bus device
 * by class id and instance. Private helpers move settings from an old point to its replacement:
 * port property values, hardware properties and property 104. Other helpers repoint display items,
 * trends and schedules from an old object identifier to a new one, and a public mapper turns a
 * point's port model type into a string id. Only SaveValidCaf and GetLegacyNetSensorDevice read
 * the shared Caf, while the helpers act only on their arguments, so no call order is enforced
 * here.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Applications.Controllers.Block;
using SolreTra.Tools.Garvevex.Applications.Controllers.DragonWorks;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements.PropertyElements;
using SolreTra.Tools.Garvevex.Clone;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using System;
using System.Collections.Generic;
using System.Linq;
using BACoid = SolreTra.Tools.Garvevex.Objects.BACoid;
using Object = SolreTra.Tools.Garvevex.Applications.Controllers.Object;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    public class ReplaceNetSensorDevice
    {
        /// <summary>
        /// Result categories a conversion can report, from full success down to having no points to
        /// convert.
        /// </summary>
        public enum ConversionStatus
        {
            Success,
            PartialSuccess,
            Infeasible,
            NoPoints
        }
        /// <summary>
        /// Set once in the constructor and never replaced, so every member that reads it sees the
        /// same configuration.
        /// </summary>
        private Caf Caf { get; set; }

        public ReplaceNetSensorDevice(Caf caf)
        {
            // A null configuration is refused at once, so later members can use Caf without null
            // checks.
            Caf = caf ?? throw new ArgumentNullException("caf");
        }

        /// <summary>
        /// Returns false and writes nothing when validation reports any failure; otherwise saves to
        /// fileName and returns true.
        /// </summary>
        public bool SaveValidCaf(string fileName)
        {
            // Validate
            var failures = Caf.Validate();
            if (failures.Any())
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "CAF could not be validated", "ReplaceNetSensorDevice", "SaveValidCaf");
                // Each failure is traced with its reason and its affected objects joined by
                // commas, for example "for A,B", so all failures are logged, not just the first.
                foreach (var failure in failures)
                {
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Error, "CAF validation fail: " + failure.Reason + " for " + string.Join(",", failure.AffectedObjects.Select(x => x.ToString())), "ReplaceNetSensorDevice", "SaveValidCaf");
                }
                return false;
            }
            
            // Saving is reached only after an empty failure list, so an invalid configuration is
            // never written to the file.
            Caf.Save(fileName, (OutputFormat)1, false);
            return true;
        }

        public ChildDevice GetLegacyNetSensorDevice(int bacnetInstance)
        {
            // Picks the first bus device whose object class id is 627 and whose instance equals
            // bacnetInstance; FirstOrDefault returns the default value when none matches, so
            // callers must check the result.
            return Caf.Device.SensorActuatorBus.Devices.FirstOrDefault(x => (int)x.Object.ClassId == 627 && x.Object.Instance == bacnetInstance);
        }

        /// <summary>
        /// The input and output lists differ only in their first entry and share 86, the block that
        /// the skip rule in CopyPortProperties checks.
        /// </summary>
        private static readonly List<AttributeSet> inputAttributeSet = new List<AttributeSet>
        {
            (AttributeSet)8000,
            (AttributeSet)86
        };

        private static readonly List<AttributeSet> outputAttributeSet = new List<AttributeSet>
        {
            (AttributeSet)7000,
            (AttributeSet)86
        };

        private static readonly List<AttributeSet> sensorProperties = new List<AttributeSet>
        {
            (AttributeSet)4512,
            (AttributeSet)3114
        };

        /// <summary>
        /// Extends sensorProperties by one further id, 3398, keeping the same first two entries.
        /// </summary>
        private static readonly List<AttributeSet> controlPointProperties = new List<AttributeSet>
        {
            (AttributeSet)4512,
            (AttributeSet)3114,
            (AttributeSet)3398
        };

        /// <summary>
        /// Includes 3113, the property that both the skip rule in CopyPortProperties and the fill
        /// in PopulateRelinquishDefault read.
        /// </summary>
        private static readonly List<AttributeSet> portPropertyAttributeSet = new List<AttributeSet>
        {
            (AttributeSet)2390,
            (AttributeSet)117,
            (AttributeSet)3113,
            (AttributeSet)661
        };

        /// <summary>
        /// A hash set of the same kind that CopyHardwarePointProperties filters on, giving
        /// constant-time membership tests.
        /// </summary>
        private static readonly HashSet<AttributeSet> hardwareAttributeSet = new HashSet<AttributeSet>
        {
            (AttributeSet)69,
            (AttributeSet)65,
            (AttributeSet)22,
            (AttributeSet)721,
            (AttributeSet)104,
            (AttributeSet)3930,
            (AttributeSet)66,
            (AttributeSet)67,
            (AttributeSet)117,
            (AttributeSet)661,
            (AttributeSet)110
        };

        /// <summary>
        /// For each block attribute found in both port lists, copies every listed property value
        /// from the old port's object to the new one, then the BACnet exposed flag. A block missing
        /// from either list is skipped without error.
        /// </summary>
        private void CopyPortProperties(GenericPointModel newPointModel, PortList oldPorts, PortList newPorts, List<AttributeSet> blockAttributes, List<AttributeSet> propAttributes)
        {
            foreach (var blockAttribute in blockAttributes)
            {
                if (oldPorts.TryGetPort(blockAttribute, out Port oldPort) &&
                    newPorts.TryGetPort(blockAttribute, out Port newPort))
                {
                    if (oldPort != null && newPort != null)
                    {
                        foreach (var propAttribute in propAttributes)
                        {
                            // Cannot write write AV value from Netsensor to analog output.  Skip this attribute
                            if (blockAttribute == (AttributeSet)86 && propAttribute == (AttributeSet)3113 && newPointModel.WriteStrategy == (AttributeWriteStrategy)1 && newPointModel is GenericOutputPointModel
                                && oldPort.Object.Properties[propAttribute].Value >= newPort.Object.Properties[propAttribute].Value)
                            {
                                continue;
                            }
                            // Only properties present on both objects are copied; a property
                            // missing on either side is left alone rather than created.
                            if (oldPort.Object.Properties[propAttribute] != null && newPort.Object.Properties[propAttribute] != null)
                            {
                                newPort.Object.Properties[propAttribute].Value = oldPort.Object.Properties[propAttribute].Value;
                            }
                        }
                        // Exposure is copied per port only when both objects allow setting it, so
                        // a fixed flag on either side stays as it is.
                        if (oldPort.Object.CanSetBacNetExposed && newPort.Object.CanSetBacNetExposed)
                        {
                            newPort.Object.BacNetExposed = oldPort.Object.BacNetExposed;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies one element into hardwareProperties only when it has a value, its index is in the
        /// given set and the target has that slot; for index 117 it also copies the value into
        /// unitsProperty when one is passed.
        /// </summary>
        private void CopyHardwarePointProperties(PropertyHandler item, HashSet<AttributeSet> hardwareAttributeSet, PropertySet hardwareProperties, PropertyHandler unitsProperty = null)
        {
            if (item.Value != null && hardwareAttributeSet.Contains((AttributeSet)(ushort)item.Indexer) && hardwareProperties[item.Indexer] != null)
            {
                hardwareProperties[item.Indexer].SetElement((IValue)item.GetElement());
                // The units mirror sits inside the outer check, so a 117 item that fails any
                // filter leaves unitsProperty unchanged too.
                if (unitsProperty != null && (AttributeSet)(ushort)item.Indexer == (AttributeSet)117)
                {
                    unitsProperty.Value = item.Value;
                }
            }
        }

        /// <summary>
        /// Fills property 104 on the new set from the old hardware port's 3113 value. This happens
        /// only when the old set lacks 104, the new set has it, and the port exists in oldPorts, so
        /// an existing old 104 value is never overwritten by the port value.
        /// </summary>
        private void PopulateRelinquishDefault(PropertySet oldHardwareProperties, PropertySet newHardwareProperties, PortList oldPorts, AttributeSet port)
        {
            if (oldHardwareProperties[(AttributeSet)104] == null && newHardwareProperties[(AttributeSet)104] != null && oldPorts.TryGetPort(port, out var hardwarePort) && hardwarePort != null)
            {
                newHardwareProperties[(AttributeSet)104].Value = hardwarePort.Object.Properties[(AttributeSet)3113].Value;
            }
        }

        /// <summary>
        /// Treats each input item's third struct field as a list of display items and repoints
        /// those whose first field references oldBacoid. The null-conditional chain skips items of
        /// other shapes instead of throwing.
        /// </summary>
        private void ChangeLinkedBacoidOfDisplayItems(GenericListPropertyHandler.GenericItems inputListItems, BACoid oldBacoid, BACoid newBacoid)
        {
            foreach (var inputItem in inputListItems)
            {
                var displayItems = inputItem?.AsStruct()?.Items?.ElementAtOrDefault(2)?.AsListOf()?.Items;
                // An empty or absent display list is passed over, so input items without display
                // entries cost nothing.
                if (displayItems != null && displayItems.Count != 0)
                {
                    foreach (var displayItem in displayItems)
                    {
                        var linkedReference = displayItem?.AsStruct()?.Items?.FirstOrDefault()?.AsBACoid();
                        if (linkedReference != null && linkedReference.Value == oldBacoid)
                        {
                            linkedReference.UpdateReference(new BACoidReference(newBacoid));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Repoints each trend whose property 132 starts with a reference to the old point's object
        /// identifier, so it logs newObj instead; other trends are untouched.
        /// </summary>
        private void SwapPointsForTrends(IEnumerable<Object> trendObjects, HardwarePoint oldPoint, Object newObj)
        {
            foreach (var trendObject in trendObjects)
            {
                var loggedReference = trendObject.Properties[(AttributeSet)132]?.AsStruct()?.Items.FirstOrDefault()?.AsBACoid();
                if (loggedReference?.Value == oldPoint.Object.ObjectIdentifier)
                {
                    loggedReference.UpdateReference(new BACoidReference(newObj.ObjectIdentifier));
                }
            }
        }

        /// <summary>
        /// For each schedule, scans the list in property 54 and repoints entries whose first field
        /// names the old point and whose fourth field is a device reference with id 1023. Entries
        /// naming the same object with any other device id are left unchanged.
        /// </summary>
        private void SwapPointsForSchedules(IEnumerable<Object> scheduleObjects, HardwarePoint oldPoint, Object newObj)
        {
            foreach (var scheduleObject in scheduleObjects)
            {
                var references = scheduleObject.Properties[(AttributeSet)54]?.AsListOf()?.Items;
                if (references != null)
                {
                    foreach (var reference in references)
                    {
                        var objectReference = reference.AsStruct()?.Items.FirstOrDefault()?.AsBACoid();
                        var deviceReference = reference.AsStruct()?.Items.ElementAtOrDefault(3)?.AsBACoid();
                        if (objectReference?.Value == oldPoint.Object.ObjectIdentifier && deviceReference != null
                            && (int)deviceReference.Value.Id == 1023)
                        {
                            objectReference.UpdateReference(new BACoidReference(newObj.ObjectIdentifier));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Maps the point's port model property to a string id; unknown types are traced as a
        /// warning and yield null, so callers must handle a null result.
        /// </summary>
        public string GetGsabPointIDForNetSensorPoint(HardwarePoint point)
        {
            string gsabPointID = null;
            var netSensorPointType = point.PhysicalPortA.PortModel.Property.Value;

            switch (netSensorPointType)
            {
                case (AttributeSet)795:
                    gsabPointID = "co2";
                    break;
                case (AttributeSet)3819:
                    gsabPointID = "fanSpeed";
                    break;
                case (AttributeSet)3818:
                    gsabPointID = "tempoccupancy";
                    break;
                case (AttributeSet)50210:
                    gsabPointID = "occupancy";
                    break;
                case (AttributeSet)63845:
                    gsabPointID = "humidity";
                    break;
                case (AttributeSet)3817:
                    // Type 3817 is split by the sign of property 69: a negative value gives
                    // warmercooler, and zero or positive gives setpoint; for example, -2 maps to
                    // warmercooler and 0 to setpoint.
                    var sign = point.Object.Properties[(AttributeSet)69].Value;
                    if (sign < 0f)
                    {
                        gsabPointID = "warmercooler";
                    }
                    else
                    {
                        gsabPointID = "setpoint";
                    }
                    break;
                case (AttributeSet)641:
                    gsabPointID = "signalStrength";
                    break;
                case (AttributeSet)941:
                    gsabPointID = "temperature";
                    break;
                case (AttributeSet)3618:
                    gsabPointID = "fanSpeedDisplay";
                    break;
                case (AttributeSet)1238:
                    gsabPointID = "faultDisplay";
                    break;
                case (AttributeSet)3619:
                    gsabPointID = "occupancyDisplay";
                    break;
                case (AttributeSet)3617:
                    gsabPointID = "temperatureDisplay";
                    break;
                case (AttributeSet)620:
                    gsabPointID = "lowBattery";
                    break;
                default:
                    Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, string.Format("Encountered unknown point {0}", netSensorPointType), "ReplaceNetSensorDevice", "GetGsabPointIDForNetSensorPoint");
                    break;
            }
            return gsabPointID;
        }

        /// <summary>
        /// Eighteen property ids held in a hash set for constant-time membership tests.
        /// </summary>
        private static readonly HashSet<AttributeSet> IntrinsicAlarmingPropertyIds = new HashSet<AttributeSet>
        {
            (AttributeSet)4305,
            (AttributeSet)35,
            (AttributeSet)569,
            (AttributeSet)52,
            (AttributeSet)72,
            (AttributeSet)113,
            (AttributeSet)17,
            (AttributeSet)4304,
            (AttributeSet)45,
            (AttributeSet)59,
            (AttributeSet)25,
            (AttributeSet)536,
            (AttributeSet)352,
            (AttributeSet)6,
            (AttributeSet)40,
            (AttributeSet)753,
            (AttributeSet)7,
            (AttributeSet)39
        };
    }
}
