/*
 * Serves commissioning requests against a connected device while keeping the local FDB in step.
 * Execute is the entry point: it takes the shared ConnectionAgent and its service adaptor, which
 * the other methods then call, so they depend on Execute having run first. Reads and writes turn
 * each FDB reference into its communications form with CommunicationsSetup before calling the
 * adaptor, then map results back to the FDB references. Edits go to the device first and are
 * written to the FDB only when the device reports success. Adaptor failures that carry an Ethernet
 * pass-through code become specific statuses, and other exceptions become ExceptionDuringRequest.
 */
namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    using SolreTra.Garvevex.DataAccess;
    using SolreTra.Garvevex.DataAccess.ClassExtensions;
    using SolreTra.Garvevex.DataAccess.Communication;
    using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using SolreTra.Garvevex.DataAccess.FunctionSpecification;
    using SolreTra.Garvevex.DataAccess.LocalRequests;
    using SolreTra.GarvevexIII.Constants;
    using System;

    /// <summary>
    /// Implements methods to interact with the underlying FDB during commissioning
    /// </summary>
    public partial class CommissioningRequest : ObjectRequest
    {
        /// <summary>
        /// Service adapter instance
        /// </summary>
        private IServiceAdapter serviceAdapterInstance;

        /// <summary>
        /// Creates a wrapper for FDB to perform commissioning related activities.
        /// </summary>
        internal readonly FdbStoredProcWrapper Fdb = new FdbStoredProcWrapper();

        /// <summary>
        /// Get reference to generated stored procedures.
        /// </summary>
        private readonly IFdbStoredProcedures procs;

        /// <summary>
        /// Garvevex Connection Manager
        /// </summary>
        private ConnectionAgent connectionData;

        /// <summary>
        /// Initializes the procs variable
        /// </summary>
        public CommissioningRequest()
        {
            // procs and Fdb are the same wrapper object. procs reaches it through the
            // stored-procedure interface, so disposing procs at the end of Execute disposes Fdb.
            this.procs = this.Fdb;
        }

        /// <summary>
        /// Signal Id for NetworkAutomation
        /// </summary>
        private const int NASignalId = 61;

        /// <summary>
        /// Executes the incoming function id
        /// </summary>
        protected override void Execute()
        {
            // The service adaptor is fetched on every Execute and kept in a field, which
            // SendCommand, GetEvents, ReadAttributes and WriteAttributes use directly.
            connectionData = ConnectionAgent.Instance;
            serviceAdapterInstance = connectionData.GetServiceAdaptor();

            // The session id is taken from sessionIdString only while the wrapper still holds
            // Guid.Empty, so a later call keeps the first id set.
            if (this.Fdb.sessionId.Equals(Guid.Empty))
            {
                this.Fdb.sessionId = new Guid(sessionIdString);
            }

            // This check comes before the try, so a disconnected device returns DeviceNotConnected
            // without running the switch or the finally block.
            if (!connectionData.IsConnected)
            {
                result = new StatusResult(Status.DeviceNotConnected, "Device not connected");
                return;
            }

            try
            {
                // Only SendCommand, EditMultiple and ReadDiagram are handled here. Every other
                // function id falls to the base dispatcher, which receives this request, so the
                // overrides below take effect there.
                switch ((CCTFunctionId)functionId)
                {
                    case CCTFunctionId.SendCommand:
                        // parameters[0] must be a Command. Any other type throws
                        // InvalidCastException, which the catch turns into ExceptionDuringRequest.
                        result = SendCommand(reference.ToString(), (Command)parameters[0]);
                        break;

                    case CCTFunctionId.EditMultiple:
                        // Statuses come back inside the container itself, per child and in
                        // StatusRollup, so the result is the changed container rather than a
                        // StatusResult.
                        result = EditMultiple((TransactionContainer)parameters[0]);
                        break;

                    case CCTFunctionId.ReadDiagram:
                        result = ReadDiagram();
                        break;

                    default:
                        result = ObjectRequest.Execute(this, (CCTFunctionId)functionId, reference, parameters);
                        break;
                }
            }
            catch (Exception exc)
            {
                // A pass-through failure maps to its specific status. Anything else keeps the full
                // exception text in the result.
                if (HandleExceptionFromServiceAdaptor(exc) is StatusResult serviceResult)
                {
                    result = serviceResult;
                }
                else
                {
                    result = new StatusResult(Status.ExceptionDuringRequest, exc.ToString());
                }
            }
            finally
            {
                ((FdbStoredProcWrapper)this.procs).Dispose();
            }
        }

        /// <summary>
        /// Write objects to FCC device.
        /// </summary>
        /// <param name="container">Transaction container with details of objects to edit</param>
        /// <returns>Status of the edit operation</returns>
        private TransactionContainer EditMultiple(TransactionContainer container)
        {
            // The internal overload takes its input by ref as a TransactionNode, so the container
            // goes through a local of that type and is cast back. That overload's return value is
            // not used here.
            TransactionNode transactionNodeInput = container;
            EditMultiple(ref transactionNodeInput);
            return (TransactionContainer)transactionNodeInput;
        }

        /// <summary>
        /// Write objects to FCC device.
        /// </summary>
        /// <param name="input">Transaction container with details of objects to edit</param>
        /// <returns>Status of the edit operation</returns>
        internal StatusResult EditMultiple(ref TransactionNode input)
        {
            // Starts as Ok and is replaced only when a child's write fails, so Ok is returned when
            // every child succeeded or the container has no children.
            StatusResult combinedResult = new StatusResult(Status.Ok);

            try
            {
                // Only a TransactionContainer passes this cast. A bare FunctionInstance throws
                // here and ends in the catch, where its parameters become a single
                // ExceptionDuringRequest status.
                TransactionContainer transactionContainer = (TransactionContainer)input;

                for (int index = 0; index < transactionContainer.Children.Length; index++)
                {
                    // Each child must be a FunctionInstance whose parameters describe one write.
                    // Its parameters are then replaced by that write's status.
                    FunctionInstance transaction = (FunctionInstance)transactionContainer.Children[index];
                    var objectInstanceToEdit = ExtractWriteAttributesParameters(transaction.Parameters);

                    transaction.Parameters = UpdateStatusResult(transaction.Parameters, WriteAttributes(objectInstanceToEdit), ref combinedResult);
                    // The loop stops at the first failing child. For example, with three children
                    // where the second fails, the first and second hold their statuses, the third
                    // keeps its original parameters, and StatusRollup holds the second child's
                    // status.
                    if (combinedResult.Code != Status.Ok)
                    {
                        transactionContainer.StatusRollup = new StatusResult(combinedResult);
                        combinedResult = new StatusResult(combinedResult);
                        break;
                    }
                }
            }
            catch (Exception exc)
            {
                // A pass-through status is returned as it is. Any other exception replaces a
                // function instance's parameters with a single status. A container keeps either
                // failure on its StatusRollup.
                if ((combinedResult = HandleExceptionFromServiceAdaptor(exc)) == null)
                {
                    combinedResult = new StatusResult(Status.ExceptionDuringRequest, exc.ToString());
                    if (!(input is TransactionContainer))
                    {
                        ((FunctionInstance)input).Parameters = new object[1];
                        ((FunctionInstance)input).Parameters[0] = new StatusResult(combinedResult);
                    }
                }

                if (input is TransactionContainer failedContainer)
                {
                    failedContainer.StatusRollup = new StatusResult(combinedResult);
                }
            }

            // Callers get the first failing child's status, a translated exception status, or Ok.
            return combinedResult;
        }

        /// <summary>
        /// Check the HRESULT and update parameter and combined result for multi save operations.
        /// </summary>
        /// <param name="parameters">Parameters received from the edit multiple request</param>
        /// <param name="currentResult">Result from the edit operation</param>
        /// <param name="combinedResult">Combined result from the previous edit operations</param>
        /// <returns>Updated the transaction parameters</returns>
        private object[] UpdateStatusResult(object[] parameters, StatusResult currentResult, ref StatusResult combinedResult)
        {
            // The incoming array is not read. The method always returns a fresh one-element array
            // holding a copy of currentResult.
            parameters = new object[1];
            parameters[0] = new StatusResult(currentResult);

            // An Ok result leaves combinedResult as it was, so a failure already recorded is not
            // overwritten by a later success.
            if (currentResult.Code != Status.Ok)
            {
                combinedResult = new StatusResult(currentResult);
            }

            return parameters;
        }

        /// <summary>
        /// Sends the Commands to local or Garvevex device
        /// </summary>
        /// <param name="objectRef">A reference to the device that will recieve the Command</param>
        /// <param name="cmd">A command to send</param>
        /// <returns>A command issued</returns>
        public override Command SendCommand(string objectRef, Command cmd)
        {
            string itemType;
            // The reference is resolved through the FDB control sequence before it is given to
            // CommunicationsSetup. The item type output is not used.
            objectRef = this.Fdb.FDBResolveControlSeq(objectRef, out itemType);

            // The command that is serialized is the request's first parameter, not the cmd
            // argument. The adaptor's reply must be a string holding a serialized Command.
            object serviceResult = serviceAdapterInstance.SendCommand(this.CommunicationsSetup(objectRef).ToString(), ((Command)parameters[0]).Serialize());

            // The reply is also stored in the shared result field, so Execute and the caller see
            // the same object. A reply that is not a Command gives null on return.
            result = Command.Deserialize((string)serviceResult);

            return result as Command;
        }

        /// <summary>
        /// Gets the events from the connected Garvevex device
        /// </summary>
        /// <param name="cmd">Command to get the events</param>
        /// <returns>Command for getting the event</returns>
        public override Command GetEvents(Command cmd)
        {
            string itemType;
            // The event log object is found by its BACnet class and instance, then resolved to a
            // control reference the same way as in SendCommand.
            string controlId = this.Fdb.GetItemidFromBacoid(EventLogClass, EventLogInstance).ToString();
            string objectRef = this.Fdb.FDBResolveControlSeq(controlId, out itemType);

            object serviceResult = serviceAdapterInstance.SendCommand(CommunicationsSetup(objectRef).ToString(), ((Command)parameters[0]).Serialize());

            result = Command.Deserialize((string)serviceResult);

            return result as Command;
        }

        /// <summary>
        /// Read attributes for controller, networked device and unnetworked point.
        /// </summary>
        /// <param name="items">Garvevex items to read the attributes from</param>
        /// <returns>Attributes of the object</returns>
        public override GarvevexItems ReadAttributes(GarvevexItems items)
        {
            // Original reference strings are saved by index because each item's Reference is
            // overwritten with its communications form for the adaptor call.
            var references = new string[items.Count];
            for (int index = 0; index < items.Count; index++)
            {
                var item = (GarvevexItem)items[index];
                references[index] = item.ReferenceString;
                item.Reference = CommunicationsSetup(item.ReferenceString);
            }

            var result = serviceAdapterInstance.ReadAttributes(items).ToString();
            var returnItems = GarvevexItems.Deserialize(result);

            var newItems = new GarvevexItems();

            // Response items are paired with request items by position, and only as many items as
            // the response holds are returned. Each returned item is the original request item
            // with ReadObject and Error copied in and its FDB reference restored.
            for (int index = 0; index < returnItems.Count; index++)
            {
                newItems.Add(items[index]);

                ((GarvevexItem)newItems[index]).ReadObject = ((GarvevexItem)returnItems[index]).ReadObject;
                // A null ReadObject gets no reference string.
                if (((GarvevexItem)newItems[index]).ReadObject != null)
                {
                    ((GarvevexItem)newItems[index]).ReadObject.ReferenceString = references[index];
                }

                ((GarvevexItem)newItems[index]).Error = ((GarvevexItem)returnItems[index]).Error;
                ((GarvevexItem)newItems[index]).Reference = new FdbReference(references[index]);
            }

            return newItems;
        }

        /// <summary>
        /// Read attributes from the active database.
        /// </summary>
        /// <param name="objectRef">Object reference string.</param>
        /// <param name="attrNos">The attributes to read from the property cache.</param>
        /// <param name="attrOnlineNos">Attributes to read from the controller.</param>
        /// <param name="attrElements">Second level values.</param>
        /// <returns>A garvevex object.</returns>
        protected internal override GarvevexObjects ReadViewAttributes(
            string objectRef,
            ushort[] attrNos,
            ushort[] attrOnlineNos,
            ushort[] attrElements)
        {
            // View attributes come from the FDB through the stored-procedure interface, while
            // online attributes are read from the controller.
            GarvevexObjects objs = FdbRequest.ReadViewAttrs(objectRef, attrNos, attrElements, this.procs);

            // An empty online list skips the controller read. Otherwise the online attributes are
            // appended to the first returned object only.
            if (attrOnlineNos.Length != 0)
            {
                AttributeInstance[] attrs = ReadAttributes(objectRef, attrOnlineNos).Attributes;
                objs[0].AppendAttributes(attrs);
            }

            return objs;
        }

        /// <summary>
        /// Writes the active database objects.
        /// </summary>
        /// <param name="objsToWrite">Objects to write (array).</param>
        /// <returns>Status result.</returns>
        protected internal override StatusResult WriteAttributes(params ObjectInstance[] objsToWrite)
        {
            // ppObjsToWrite keeps each object's original FDB reference so it can be restored
            // before the FDB write, because ReferenceString is replaced by its communications form
            // below.
            var ppObjsToWrite = new string[objsToWrite.Length];
            // Sized to the input count because each object adds at most one extra instance: the
            // branch that adds one ends with a break out of that object's attribute loop.
            var noHardwareInstances = new ObjectInstance[objsToWrite.Length];
            var noHardwareInstancesIndexer = 0;

            for (int i = 0; i < objsToWrite.Length; i++)
            {
                ushort? bacnetClass = ClassCacheManager
                    .CurrentCache
                    .GetBACnetClass(objsToWrite[i].Classid);

                // A null BACnet class counts as not a device, so time zone handling is skipped for
                // that object.
                var isDevice = bacnetClass.HasValue && bacnetClass.Value == DictionaryEnumHelper.AsUShort(ClassId.Device);

                ppObjsToWrite[i] = objsToWrite[i].ReferenceString;
                objsToWrite[i].ReferenceString = this.CommunicationsSetup(objsToWrite[i].ReferenceString).ToString();

                bool bacnetExposed = false;
                bool bacnetExposedIsSet = false;
                bool stateTextIsSet = false;
                string refId;
                foreach (var attribute in objsToWrite[i].Attributes)
                {
                    // For these class ids, a StatesText edit may need a StateText attribute
                    // derived from it. Every break in this branch leaves the attribute loop, so
                    // attributes after StatesText get no handling here.
                    if (objsToWrite[i].Classid == 528 ||
                        objsToWrite[i].Classid == 526 ||
                        objsToWrite[i].Classid == 529 ||
                        objsToWrite[i].Classid == 527 ||
                        objsToWrite[i].Classid == 530 ||
                        objsToWrite[i].Classid == 531)
                    {
                        if (attribute.Id == ClassAttr.StatesText)
                        {
                            ushort elementId = ((GarvevexEnum)attribute.Value).ElementId;
                            // Scans all of the object's attributes, not only those after
                            // StatesText, so BacnetExposed and StateText are found in any order.
                            for (int index = 0; index < objsToWrite[i].Attributes.Length; index++)
                            {
                                if (objsToWrite[i].Attributes[index].Id == ClassAttr.BacnetExposed)
                                {
                                    bacnetExposed = (bool)objsToWrite[i].Attributes[index].Value;
                                    bacnetExposedIsSet = true;
                                }

                                if (objsToWrite[i].Attributes[index].Id == ClassAttr.StateText)
                                {
                                    stateTextIsSet = true;
                                }
                            }

                            // StatesText without BacnetExposed stops the whole write with
                            // MissingParameter before anything is sent.
                            if (!bacnetExposedIsSet)
                            {
                                throw new GarvevexException(Status.MissingParameter, "States Text and BACnet Exposed must always be written together!");
                            }

                            // A StateText already supplied by the caller, or a port that is not
                            // BACnet exposed, needs nothing derived.
                            if (stateTextIsSet || !bacnetExposed)
                            {
                                break;
                            }

                            // The ControlPort is built from the communications reference set
                            // above, the chosen enum element id and the fixed "0:0".
                            ControlPort controlPort = new ControlPort(
                                                          objsToWrite[i].ReferenceString,
                                                          objsToWrite[i].ClassVersion,
                                                          objsToWrite[i].Classid,
                                                          bacnetExposed,
                                                          elementId,
                                                          "0:0");

                            // The list that ValidateEnumModification returns against the FDB
                            // becomes the value of a new StateText attribute appended to the
                            // object, so it is written with the rest.
                            GarvevexListOf newListOf = controlPort.ValidateEnumModification(Fdb);

                            AttributeInstance stateTextAttribute = new AttributeInstance(ClassAttr.StateText, newListOf);

                            objsToWrite[i].AppendAttributes(new[] { stateTextAttribute });
                            break;
                        }
                    }

                    // For these class ids, cloud agent and aggregation settings are also written
                    // to the related hardware object when one is found.
                    if (objsToWrite[i].Classid == 556 || objsToWrite[i].Classid == 555)
                    {
                        if (attribute.Id == ClassAttr.CloudAgentEnabled || attribute.Id == ClassAttr.AggregationConvention)
                        {
                            // The lookup uses the saved FDB reference, since ReferenceString
                            // already holds the communications form. Only the reference id and the
                            // signal source id outputs are used.
                            refId = this.Fdb.FDBGetGarvevexHardwareReferenceId(ppObjsToWrite[i], true, out int classid, out int majorVersion, out int minorVersion, out int bacnetClassid, out int instance, out int signalSourceId);
                            // No extra write is made when the lookup gives an empty GUID or the
                            // signal source is NASignalId.
                            if (refId.Equals(Guid.Empty.ToString()) || signalSourceId == NASignalId)
                            {
                                break;
                            }

                            var tempInstances = new[]
                            {
                                new AttributeInstance(attribute.Id, attribute.Value)
                            };

                            // The extra instance carries only this one attribute and is addressed
                            // in communications form like the others.
                            noHardwareInstances[noHardwareInstancesIndexer] = new ObjectInstance(refId, tempInstances);
                            noHardwareInstances[noHardwareInstancesIndexer].ReferenceString = this.CommunicationsSetup(noHardwareInstances[noHardwareInstancesIndexer].ReferenceString).ToString();

                            noHardwareInstancesIndexer++;
                            break;
                        }
                    }

                    // A device's TimeZone edit passes the enum element id, as a string, to
                    // DeviceTimeZoneHelper together with the object being written. This is not
                    // reached for attributes after an earlier break.
                    if (isDevice && attribute.Id == ClassAttr.TimeZone)
                    {
                        DeviceTimeZoneHelper.ManageTimeZoneEdit((attribute.Value as GarvevexEnum).ElementId.ToString(), objsToWrite[i]);
                    }
                }
            }

            // The adaptor receives the original objects followed by the extra hardware instances.
            // For example, two objects where one class 556 object sets CloudAgentEnabled with a
            // valid hardware id give three instances: both objects, then the hardware one.
            var allInstances = new ObjectInstance[objsToWrite.Length + noHardwareInstancesIndexer];
            var allInstancesIndexer = 0;
            for (int i = 0; i < objsToWrite.Length; i++)
            {
                allInstances[allInstancesIndexer] = objsToWrite[i];
                allInstancesIndexer++;
            }

            for (int i = 0; i < noHardwareInstancesIndexer; i++)
            {
                allInstances[allInstancesIndexer] = noHardwareInstances[i];
                allInstancesIndexer++;
            }

            string writeResponse = serviceAdapterInstance.WriteAttributes(allInstances);
            StatusResult writeResult = StatusResult.DeserializeWriteResponse(writeResponse);

            // Reference strings are restored and the FDB is written only after the device accepts
            // the write. Otherwise the device's status is returned as it is and the objects keep
            // their communications references.
            if (writeResult.Code == Status.Ok)
            {
                for (int i = 0; i < objsToWrite.Length; i++)
                {
                    objsToWrite[i].ReferenceString = ppObjsToWrite[i];
                }

                var fdbWriter = new FdbAttributeWriter(this.Fdb);
                // Only the original objects are written to the FDB. The extra hardware instances
                // went to the device only.
                writeResult = fdbWriter.WriteAttributes(objsToWrite);

                // A failed FDB write after a successful device write keeps the FDB status and puts
                // that explanation in front of its note.
                if (writeResult.Code != Status.Ok)
                {
                    writeResult.Note = "There was a problem applying the changes made during Commissioning to the CAF. They were successfully applied to the controller. We suggest that you upload to get your changes into a CAF file.\n" + writeResult.Note;
                }
            }

            return writeResult;
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        /// <param name="createObject">The object to create.</param>
        /// <returns>Nothing</returns>
        protected internal override StatusResult CreateObject(ObjectInstance createObject)
        {
            // Not supported
            throw new Exception("Not supported");
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        /// <param name="reference">Object reference string.</param>
        /// <returns>Nothing</returns>
        protected internal override StatusResult DeleteItem(string reference)
        {
            // Not Supported
            throw new Exception("Not supported");
        }

        /// <summary>
        /// Translates an Ethernet pass-through failure from the service adaptor into a status result.
        /// </summary>
        /// <param name="exc">The exception raised by the service adaptor.</param>
        /// <returns>The matching status result, or null when the exception is not a pass-through failure.</returns>
        protected StatusResult HandleExceptionFromServiceAdaptor(Exception exc)
        {
            // Every exception passed here is traced as a warning, including those that are not
            // pass-through failures.
            Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, exc.ToString(), "CommissioningRequest", "Execute");

            // A pass-through failure is recognised only when the inner exception is exactly
            // System.Exception, not a subclass, with the message ETHERNET_PASSTHRU. Its own inner
            // exception's message must then hold an integer code.
            if (exc.InnerException != null &&
                exc.InnerException.GetType() == typeof(Exception) &&
                exc.InnerException.Message.Equals("ETHERNET_PASSTHRU"))
            {
                StatusResult passthruResult = new StatusResult(Status.EthernetPassthruFailed);
                // 565 gives EthernetPassthruNotSupported, 566 gives EthernetPassthruInUse, 567
                // gives EthernetPassthruTimeout, and any other integer keeps
                // EthernetPassthruFailed. A message that is not an integer makes int.Parse throw
                // out of this method.
                int passthruCode = int.Parse(exc.InnerException.InnerException.Message);

                if (passthruCode == 565)
                {
                    passthruResult.Code = Status.EthernetPassthruNotSupported;
                }
                else if (passthruCode == 566)
                {
                    passthruResult.Code = Status.EthernetPassthruInUse;
                }
                else if (passthruCode == 567)
                {
                    passthruResult.Code = Status.EthernetPassthruTimeout;
                }

                return passthruResult;
            }

            // A null return tells callers to build their own ExceptionDuringRequest result.
            return null;
        }
    }
}
