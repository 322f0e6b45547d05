namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Communication;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using DataSourceAddressResolution;
    using Synchronization.Common;
    using SolreTra.GarvevexIII.Constants;
    using TraceLevel = System.Diagnostics.TraceLevel;

    /// <summary>
    /// BaseDataRetrievalStrategy implements IDataRetrievalStrategy as a base class on which to implement
    /// more specific implementations of IDataRetrievalStrategy.
    /// </summary>
    public abstract class BaseDataRetrievalStrategy : IDataRetrievalStrategy
    {
        /// <summary>
        /// A prefix that is used to create MSTP primary addresses.
        /// </summary>
        protected const string MstpReferencePrefix = "/$MSTP";

        /// <summary>
        /// The status of a COM Test that is still underway.
        /// </summary>
        private const ushort TestStatusInProgress = 0xFFFF;

        /// <summary>
        /// Returns a collection of SAB Device BACoids.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <returns>an enumeration of Device BACoids</returns>
        public abstract IEnumerable<GarvevexBACoid> GetSabDeviceBACoids(ushort macAddress);

        /// <summary>
        /// Returns a collection of SAB Device BACoids.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <returns>an enumeration of Device BACoids</returns>
        public abstract IEnumerable<GarvevexBACoid> GetSabdiBACoids(ushort macAddress);

        /// <summary>
        /// Returns the value of an attribute of the given device.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="bacoid">The device's Device BACoid</param>
        /// <param name="attributeId">The attribute to read</param>
        /// <returns>An object containing the value of the attribute</returns>
        public abstract object ReadAttrValue(ushort macAddress, GarvevexBACoid bacoid, ushort attributeId);

        /// <summary>
        /// Returns the value of an attribute of the given device.
        /// </summary>
        /// <param name="instanceNumber">The device's Device Instance</param>
        /// <param name="bacoid">The device's Device BACoid</param>
        /// <param name="attributeId">The attribute to read</param>
        /// <returns>An object containing the value of the attribute</returns>
        public abstract object ReadAttrValue(uint instanceNumber, GarvevexBACoid bacoid, ushort attributeId);

        /// <summary>
        /// Returns the values of the given device's attributes.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="attributes">The requested device attributes</param>
        /// <returns>A dictionary whose keys are BACoid + AttrId tuples and whose values are objects representing the values
        /// of the corresponding properties</returns>
        public abstract IDictionary<Tuple<GarvevexBACoid, ushort>, object> ReadAttrValues(
            ushort macAddress, IDictionary<GarvevexBACoid, IEnumerable<ushort>> attributes);

        /// <summary>
        /// Returns a collection of SAB Device BACoids.
        /// </summary>
        /// <param name="propertyData"> a collection of Garvevex BACoid Tuples mapped to values 
        /// garvevex BACoid as a value type for the property "List Reference" Present Value Attributes for each SABDevices .</param>
        /// <returns>a collection of Garvevex BACoid Tuples mapped to values 
        /// garvevex BACoid as a value type for the property "List Reference" Present Value Attributes for each SABDevices </returns>
        public abstract IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>> GetSabDeviceBACoidToChildListBACoids(
            IDictionary<Tuple<GarvevexBACoid, ushort>, object> propertyData);

        /// <summary>
        /// Returns a collection of SAB child list Device BACoids to Mapped BACoids.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="sabDeviceBACoidToChildListBACoids"> GetSabDeviceBACoidToChildListBACoids.</param>
        /// <returns>A collection of SAB child list Device BACoids to Mapped BACoids</returns>
        public abstract IDictionary<GarvevexBACoid, GarvevexBACoid> GetSabChildListBACoidToJalberioBACoid(
            ushort macAddress,
            IDictionary<GarvevexBACoid, IEnumerable<GarvevexBACoid>> sabDeviceBACoidToChildListBACoids);

        /// <summary>
        /// Returns the raw value from an FC / ADS Controller.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="routerMacAddress">The MAC address of the router to the device</param>
        /// <param name="instance">For device connections this would be Null, for Network Trunk connections this would be the controllers instance.</param>
        /// <returns>A raw object that represents the data like device name, model, firmware as a Meatsys list of string, or a Error in case of failure</returns>
        public object GetControllerInfoRaw(ushort macAddress, ushort routerMacAddress, uint? instance)
        {
            // Format object reference.
            MstpReference mstpObjectId = null;
            // Three ways of addressing the device: a null instance targets the device by MAC
            // behind the given router on trunk 1, a sensor/actuator bus connection ignores both
            // MAC arguments and uses MAC 0 with routing MAC 255 on trunk 0, and any other
            // connection addresses the controller by its instance number.
            if (instance == null)
            {
                // Create Object Id that points to device.
                mstpObjectId = new MstpReference(
                    macAddress,
                    (ushort)ClassId.AnalogInputClass,
                    MstpReference.DefaultObjectInstance)
                {
                    Trunk = 1,
                    RoutingMacAddress = routerMacAddress
                };
            }
            else if (ConnectionAgent.Instance.BusType == BusType.SensorActuatorBus)
            {
                // Create Object Id that points to device.
                mstpObjectId = new MstpReference(
                    0,
                    (ushort)ClassId.AnalogInputClass,
                    MstpReference.DefaultObjectInstance)
                {
                    Trunk = 0,
                    RoutingMacAddress = 255
                };
            }
            else
            {
                // Create Object Id that points to device.
                mstpObjectId = new MstpReference(
                    instance.Value,
                    (ushort)ClassId.AnalogInputClass,
                    MstpReference.DefaultObjectInstance);
            }

            // The command index defaults to trunk 1 and is replaced by the adapter's DeviceTrunk
            // only when the service adaptor is a WSAdapter.
            object[] indexes = new object[] { (ushort)1 };
            if (ConnectionAgent.Instance.GetServiceAdaptor() is WSAdapter)
            {
                indexes[0] = ((WSAdapter)ConnectionAgent.Instance.GetServiceAdaptor()).DeviceTrunk;
            }

            Command getControllerInfoCommand = new Command(
                    CommunicationRequest.CCT_GET_CONTROLLER_INFORMATION,
                    indexes);

            // The caller can be only one of the following FM9 and ADS.
            // We might get a null response for a FM9 device, if the reference is not yet resolved.
            Command response = Command.Deserialize(
                ConnectionAgent.Instance.GetServiceAdaptor().GetControllerInfo(
                    mstpObjectId.ToString(),
                    getControllerInfoCommand.Serialize()));
            // This error code means the reference is not yet loaded, so a direct attribute read is
            // issued to load it, and that read's response replaces the first one.
            if (response.ElemType == Command.CommandElements.CmdErrElem && response.CmdError.Code == (int)Status.SAB_UNSOLICITED_REFERENCES_INITIALIZED)
            {
                //this means the reference is not present in the npm so to load that we need to call readattr
                response = ConnectionAgent.Instance.ReadAttrsFrDevice(mstpObjectId);
            }

            // An error from either the first request or the fallback read is logged and returned
            // as a StatusResult rather than thrown, so callers must test the type of the result.
            if (response.ElemType == Command.CommandElements.CmdErrElem)
            { 
                StatusResult statusResult = new StatusResult((Status)response.CmdError.Code);
                // The log message names the MAC pair for device connections and the instance
                // otherwise, which matches the addressing choice made above.
                if (instance == null)
                {
                    Trace.WriteLine(
                        TraceLevel.Error,
                        string.Format(
                            "GetControllerInfo for MacAddress {0} RouterMacAddress {1} failed with code {2}",
                            macAddress,
                            routerMacAddress,
                            statusResult.CodeNumber.ToString(CultureInfo.InvariantCulture)),
                        typeof(BaseDataRetrievalStrategy),
                        nameof(GetControllerInfo));
                }
                else
                {
                    Trace.WriteLine(
                    TraceLevel.Error,
                    string.Format(
                        "GetControllerInfo for instance {0}  failed with code {1}",
                        instance,
                        statusResult.CodeNumber.ToString(CultureInfo.InvariantCulture)),
                    typeof(BaseDataRetrievalStrategy),
                    nameof(GetControllerInfo));
                }

                return statusResult;
            }

            // The order of the information is important and hardcoded in the ControllerInfo class, do not change the order
            CommandParameter[] parameters = response.Parameters;
            // The list keeps the response's parameter order exactly, because ControllerInfo reads
            // fields by fixed position.
            GarvevexList controllerInfoParameters = new GarvevexList(parameters.Length);
            // This assumes the response carries at least seven parameters; a shorter response
            // throws IndexOutOfRangeException. A null at index 6 is stored as an empty string.
            if (parameters[6].Value == null)
            {
                parameters[6].Value = string.Empty;
            }

            foreach (CommandParameter parameter in parameters)
            {
                controllerInfoParameters.Add(parameter.Value);
            }

            return controllerInfoParameters;
        }

        /// <summary>
        /// Returns the controller information of a device.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="routerMacAddress">The MAC address of the router to the device</param>
        /// <param name="instance">For device connections this would be Null, for Network Trunk connections this would be the controllers instance.</param>
        /// <returns>A ControllerInfo class that contains the device's name, model enum and firmware version</returns>
        public ControllerInfo GetControllerInfo(ushort macAddress, ushort routerMacAddress, uint? instance = null)
        {
            // Both an error status and a result that is not a GarvevexList come back as null, so a
            // null return does not say which failure happened.
            object result = GetControllerInfoRaw(macAddress, routerMacAddress, instance);
            if (result is StatusResult)
            {
                return null;
            }

            GarvevexList controllerInfoParameters = result as GarvevexList;
            if (controllerInfoParameters != null)
            {
                return new ControllerInfo(controllerInfoParameters);
            }

            return null;
        }

        /// <summary>
        /// Runs a communication test against a SAB device and returns its status.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="routerMacAddress">The MAC address of the router to the device</param>
        /// <returns>A status value representing the result of the communication test.</returns>
        public ushort GetSabDeviceStatus(ushort macAddress, ushort routerMacAddress)
        {
            // The destination has to be written before polling, because the status is read from
            // the test object on the router, not on the tested device.
            WriteComTestDestination(macAddressToTest: macAddress, fcbMacAddress: routerMacAddress);

            const int MaxRetryAttempts = 3;
            const int RetryPeriodInMilliseconds = 2000;
            const ushort TestStillInProgressStatus = 432;

            int attemptsRemaining = MaxRetryAttempts;
            // The loop polls at most three times and sleeps before each read, so the first read
            // comes after 2 s and the call blocks for up to about 6 s.
            while (attemptsRemaining-- > 0)
            {
                System.Threading.Thread.Sleep(RetryPeriodInMilliseconds);

                ushort readStatus = this.ReadTestStatus(macAddress: routerMacAddress);
                // 0xFFFF means the test is still running. ReadTestStatus also returns it when the
                // read fails, so a failed read is treated as still in progress and polling goes
                // on.
                if (readStatus != TestStatusInProgress)
                {
                    return readStatus;
                }
            }

            //3 retry attempts and the test is still not complete
            return TestStillInProgressStatus;
        }

        /// <summary>
        /// Writes the destination for the communication test.
        /// </summary>
        /// <param name="macAddressToTest">The Mac Address of the device for which we need to get the status.</param>
        /// <param name="fcbMacAddress">The Mac Address of the FCB that is directly connected to the FC Ethernet trunk.</param>
        private void WriteComTestDestination(ushort macAddressToTest, ushort fcbMacAddress)
        {
            const int ComunicationTestClassId = 307;
            const int DestinationSabAddressAttributeId = 1036;

            // The communication test object is class 307, instance 2, on the router addressed by
            // fcbMacAddress.
            string mstpResource = FormatMstpReference(fcbMacAddress, new GarvevexBACoid((ClassId)ComunicationTestClassId, 2u));

            // The cast to byte keeps only the low 8 bits of the MAC address, so a value above 255
            // wraps around (for example 0x0105 becomes 5).
            AttributeInstance attributeInstance = new AttributeInstance(
                (ClassAttr)DestinationSabAddressAttributeId,
                (byte)macAddressToTest);

            ObjectInstance commTestObjectInstance = new ObjectInstance(
                mstpResource,
                new AttributeInstance[] { attributeInstance });

            ConnectionAgent.Instance.GetServiceAdaptor().WriteAttributes(
                new ObjectInstance[] { commTestObjectInstance });
        }

        /// <summary>
        /// Reads the provided test's test status.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <returns>The test status attribute of the communication test.</returns>
        private ushort ReadTestStatus(ushort macAddress)
        {
            const int ComunicationTestClassId = 307;
            const ushort TestStatusId = 30033;

            string mstpResource = FormatMstpReference(macAddress, new GarvevexBACoid((ClassId)ComunicationTestClassId, 2u));
            GarvevexItems items = new GarvevexItems()
                    {
                        new GarvevexItem(mstpResource, new ushort[] 
                        {                  
                            TestStatusId,     
                        })
                    };

            GarvevexItems results = GarvevexItems.Deserialize(
                ConnectionAgent.Instance.GetServiceAdaptor().ReadAttributes(items).ToString());

            foreach (GarvevexItem item in results)
            {
                // An item error is logged but not returned; the loop still looks for a usable
                // attribute.
                if (item.Error != null)
                {
                    Trace.WriteLine(
                        TraceLevel.Error,
                        string.Format(
                            AgentString.Get("Err0152"),
                            item.Error.Code),
                        "BaseDataRetrievalStrategy",
                        "ReadTestStatus");
                }

                if (item.ReadObject == null || item.ReadObject.Attributes == null)
                {
                    continue;
                }

                foreach (AttributeInstance attribute in item.ReadObject.Attributes)
                {
                    // Only a boxed ushort with the status id counts. Any other value type is
                    // skipped, as if it were absent.
                    if (attribute == null || (int)attribute.Id != TestStatusId || !(attribute.Value is ushort))
                    {
                        continue;
                    }

                    return (ushort)attribute.Value;
                }
            }

            // No usable status value was found, so this reports the test as still in progress.
            return TestStatusInProgress;
        }

        /// <summary>
        /// Formats an MSTP resource.
        /// </summary>
        /// <param name="macAddress">The device's MAC Address</param>
        /// <param name="bacoid">The contained device's Device BACoid</param>
        /// <returns>An object containing the formatted string</returns>
        protected static string FormatMstpReference(ushort macAddress, GarvevexBACoid bacoid)
        {
            // Example: MAC 5 with class 307 and instance 2 gives "/$MSTP:1:5:307:2".
            return string.Format(
                CultureInfo.InvariantCulture,
                "{0}:1:{1}:{2}:{3}",
                MstpReferencePrefix,
                macAddress,
                bacoid.ClassNumber,
                bacoid.Instance);
        }

        /// <summary>
        /// Formats an MSTP resource.
        /// </summary>
        /// <param name="instanceNumber">The device's Device Instance</param>
        /// <param name="bacoid">The contained device's Device BACoid</param>
        /// <returns>An object containing the formatted string</returns>
        protected static string FormatMstpReference(uint instanceNumber, GarvevexBACoid bacoid)
        {
            // The "i." prefix marks the address as a device instance rather than a MAC, for
            // example "/$MSTP:1:i.1234:307:2".
            return string.Format(
                CultureInfo.InvariantCulture,
                "{0}:1:i.{1}:{2}:{3}",
                MstpReferencePrefix,
                instanceNumber,
                bacoid.ClassNumber,
                bacoid.Instance);
        }
    }
}
