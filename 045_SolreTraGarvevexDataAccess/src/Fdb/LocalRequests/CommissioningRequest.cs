using System;
using System.Globalization;
using System.Collections.Generic;
using System.Linq;
using Garvevex.Core.ProcessBridge.DataTypes;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.DataTypes;
using LocalRequest = SolreTra.Garvevex.DataAccess.LocalRequests.Request;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.FunctionSpecification;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.External;
using SolreTra.Garvevex.DataAccess.ClassExtensions;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
    /// <summary>
    /// Commissioning specific Fdb-level request.
    /// </summary>
    public partial class CommissioningRequest : ObjectRequest
    {
        #region Data

        private IServiceAdapter serviceAdapterInstance;

        // Stored procedure wrapper:
        internal readonly FdbStoredProcWrapper Fdb;
        private readonly IFdbStoredProcedures procs;
        private ConnectionAgent connectionData;

        /// <summary>
        /// Network Automation signal class ID.
        /// </summary>
        private const int NASignalId = 61;

        #endregion

        /// <summary>
        /// Construct a configuration request. This constructor does not set the
        /// outstanding request flag since the service request called by this request has set
        /// it already.
        /// </summary>
        public CommissioningRequest()
        {
            Fdb = new FdbStoredProcWrapper();
            procs = Fdb;
        }

        /// <summary>
        /// Calls the appropriate procedure for the configuration request that was sent
        /// by the specification handler.
        /// </summary>
        protected override void Execute()
        {
            connectionData = ConnectionAgent.Instance;
            serviceAdapterInstance = connectionData.GetServiceAdaptor();

            // The wrapper's session is set from the request only once; a session that is already
            // set is kept.
            if ( Fdb.sessionId.Equals( Guid.Empty ))
            {
                Fdb.sessionId = new Guid( sessionIdString );
            }

            // With no connection nothing is sent, and the finally block below does not run, so Fdb
            // is not disposed on this path.
            if ( !connectionData.IsConnected )
            {
                result = new StatusResult( Status.NotConnectedError, "Device not connected" );
                return;
            }

            try
            {
                switch ((CCTFunctionId)functionId)
                {
                    case CCTFunctionId.SendCommand:
                        result = SendCommand( reference.ToString(), (Command)parameters[ 0 ] );
                        break;
                    case CCTFunctionId.EditMultiple:
                        result = EditMultiple( (TransactionContainer)( parameters[ 0 ] ) );
                        break;
                    case CCTFunctionId.ReadDiagram:
                        result = ReadDiagram();
                        break;
                    default:
                        result = ObjectRequest.Execute( this, (CCTFunctionId)functionId, reference, parameters );
                        break;
                }
            }
            catch ( Exception e )
            {
                // Connection failures reported by the service adaptor become specific status
                // codes; any other exception becomes a GarvevexException status that carries its
                // text.
                StatusResult deviceNotConnected = HandleExceptionFromServiceAdaptor( e );
                if ( deviceNotConnected != null )
                {
                    result = deviceNotConnected;
                }
                else
                {
                    result = new StatusResult( Status.GarvevexException, e.ToString() );
                }
            }
            finally
            {
                // The wrapper is disposed after every dispatched call, whether it succeeded or
                // failed.
                Fdb.Dispose();
            }
        }

        /// <summary>
        /// Loop through each of the transactions in the container,
        /// making the appropriate route call based on the id
        /// and updating the status to be equal to the return
        /// status of the procedure.
        /// </summary>
        private TransactionContainer EditMultiple( TransactionContainer container )
        {
            // The container is passed as its base type so the ref overload below can handle it,
            // and the same container comes back with its statuses filled in.
            TransactionNode workingCopy = container;
            StatusResult editStatus = EditMultiple( ref workingCopy );
            if ( editStatus != null && editStatus.Code != Status.Good )
            {
                ( (TransactionContainer)workingCopy ).StatusRollup = new StatusResult( editStatus );
            }
            return (TransactionContainer)workingCopy;
        }

        /// <summary>
        /// Loop through each of the transactions in the container,
        /// making the appropriate route call based on the id
        /// and updating the status to be equal to the return
        /// status of the procedure.
        /// </summary>
        internal SolreTra.Garvevex.DataAccess.DataTypes.StatusResult EditMultiple( ref SolreTra.Garvevex.DataAccess.DataTypes.TransactionNode input )
        {
            SolreTra.Garvevex.DataAccess.DataTypes.StatusResult result = new SolreTra.Garvevex.DataAccess.DataTypes.StatusResult( Status.Good );
            try
            {
                TransactionContainer editMultipleTransaction = (TransactionContainer)input;

                for ( int i = 0; i < editMultipleTransaction.Children.Length; i++ )
                {
                    FunctionInstance transaction = (FunctionInstance)editMultipleTransaction.Children[ i ];
                    ObjectInstance writeAttributesParameters = ExtractWriteAttributesParameters( (object[])transaction.Parameters );
                    // Each transaction's parameters are replaced by its own write status, so the
                    // caller reads the result of each edit from the container.
                    transaction.Parameters = UpdateStatusResult( (object[])transaction.Parameters, WriteAttributes( writeAttributesParameters ), ref result );

                    // Processing stops at the first failed transaction. Transactions after it keep
                    // their original parameters and are never written.
                    if ( result.Code != Status.Good )
                    {
                        editMultipleTransaction.StatusRollup = new StatusResult( result );
                        result = new StatusResult( result );
                        break;
                    }
                }
            }
            catch ( Exception e )
            {
                // Connection failures keep their specific status code. Any other failure is stored
                // as the only parameter of a function instance; a container gets it on its
                // StatusRollup from the caller.
                result = HandleExceptionFromServiceAdaptor( e );
                if ( result == null )
                {
                    result = new StatusResult( Status.GarvevexException, e.ToString() );
                    if ( input is FunctionInstance )
                    {
                        ( (FunctionInstance)input ).Parameters = new object[ 1 ];
                        ( (object[])( (FunctionInstance)input ).Parameters )[ 0 ] = new StatusResult( result );
                    }
                }
            }
            return result;
        }

        private object[] UpdateStatusResult( object[] parameters, StatusResult currentResult, ref StatusResult combinedResult )
        {
            // The incoming parameters are thrown away; the returned array holds only a copy of
            // this transaction's status.
            parameters = new object[] { new StatusResult( currentResult ) };

            if ( currentResult.Code != Status.Good )
            {
                // The combined result is changed only on failure, so a later success cannot cover
                // an earlier error.
                combinedResult = new StatusResult( currentResult );
            }
            return parameters;
        }

        /// <summary>
        /// Handle special case exceptions that are sent from the serviceAdaptor.
        /// </summary>
        /// <param name="e">The Exception thrown be the communication layer.</param>
        /// <returns>Null if no special case was handled. Otherwise returns a status result.</returns>
        protected StatusResult HandleExceptionFromServiceAdaptor( Exception e )
        {
            Trace.WriteLine( System.Diagnostics.TraceLevel.Warning, e.ToString(), "CommissioningRequest", "Execute" );

            // Only an inner exception of exactly type Exception whose message is
            // "ETHERNET_PASSTHRU" is treated as a connection failure; subclasses of Exception do
            // not match the type test.
            if ( e.InnerException != null && e.InnerException.GetType() == typeof( Exception ) && e.InnerException.Message.Equals( "ETHERNET_PASSTHRU" ) )
            {
                StatusResult result = new StatusResult( Status.DeviceNotConnectedError );

                // The innermost message must hold an integer status code; a non-numeric message
                // makes int.Parse throw from inside the handler. Codes other than the three listed
                // leave the result at DeviceNotConnectedError.
                if ( int.Parse( e.InnerException.InnerException.Message ) == (int)Status.DeviceCommunicationTimedOut )
                {
                    result.Code = Status.DeviceCommunicationTimedOut;
                }
                else if ( int.Parse( e.InnerException.InnerException.Message ) == (int)Status.ErrorConnectingToDevice )
                {
                    result.Code = Status.ErrorConnectingToDevice;
                }
                else if ( int.Parse( e.InnerException.InnerException.Message ) == (int)Status.ErrorSendingPacketToDevice )
                {
                    result.Code = Status.ErrorSendingPacketToDevice;
                }
                return result;
            }

            // A null return tells callers that no connection case applied, so they build a
            // GarvevexException status from the exception text instead.
            return null;
        }

        /// <summary>
        /// Send a command to an object on a device.
        /// </summary>
        /// <param name="objectRef">Reference string for the object.</param>
        /// <param name="cmd">Command to send to the object.</param>
        /// <returns>The result of the command.</returns>
        public override Command SendCommand( string objectRef, Command cmd )
        {
            string status;

            objectRef = this.Fdb.FDBResolveControlSeq( objectRef, out status );

            // The command sent is always parameters[0] from the request, not the cmd argument.
            string xmlCommandResult = serviceAdapterInstance.SendCommand( CommunicationsSetup( objectRef ).ToString(), ( (Command)( parameters[ 0 ] ) ).Serialize() );
            result = Command.Deserialize( xmlCommandResult );

            return result as Command;
        }

        /// <summary>
        /// Receives events from Event log.
        /// </summary>
        /// <param name="cmd">Command to send to the object.</param>
        /// <returns>The result of the command.</returns>
        public override Command GetEvents(Command cmd)
        {
            string status;

            string eventLog = this.Fdb.GetItemidFromBacoid(EventLogClass, EventLogInstance).ToString();
            string objectRef = this.Fdb.FDBResolveControlSeq(eventLog, out status);

            // As in SendCommand, the command sent is parameters[0], not cmd; it is sent to the
            // event log object resolved from its BACnet id.
            string xmlCommandResult = serviceAdapterInstance.SendCommand(CommunicationsSetup(objectRef).ToString(), ((Command)(parameters[0])).Serialize());
            result = Command.Deserialize(xmlCommandResult);

            return result as Command;
        }

        /// <summary>
        /// Reads the requested attributes for the cached item specified
        /// in the given items. Does not support non-MSI format so those items will fail.
        /// </summary>
        /// <param name="items">GarvevexItems collection to read items for.</param>
        /// <returns>A reference to the same GarvevexItems collection that was passed in containing the results of the reads.</returns>
        public override GarvevexItems ReadAttributes( GarvevexItems items )
        {
            // BT must set the object itemids.
            string[] oldObjReferences = new string[ items.Count ];
            // References are switched to their communications form for the adaptor; the originals
            // are saved so they can be put back on the results.
            for ( int i = 0; i < items.Count; ++i )
            {
                GarvevexItem currentItem = (GarvevexItem)items[ i ];
                oldObjReferences[ i ] = currentItem.ReferenceString;
                currentItem.Reference = CommunicationsSetup( currentItem.ReferenceString );
            }

            string xmlResult = serviceAdapterInstance.ReadAttributes( items ).ToString();
            GarvevexItems newItems = GarvevexItems.Deserialize( xmlResult );

            GarvevexItems resolvedItems = new GarvevexItems();
            // Results are matched to the request by position, so the adaptor must return items in
            // the same order and no more of them than were sent.
            for ( int i = 0; i < newItems.Count; ++i )
            {
                resolvedItems.Add( items[ i ] );
                ( (GarvevexItem)resolvedItems[ i ] ).ReadObject = ( (GarvevexItem)newItems[ i ] ).ReadObject;
                if ( ( (GarvevexItem)resolvedItems[ i ] ).ReadObject != null )
                {
                    ( (GarvevexItem)resolvedItems[ i ] ).ReadObject.ReferenceString = oldObjReferences[ i ];
                }
                ( (GarvevexItem)resolvedItems[ i ] ).Error = ( (GarvevexItem)newItems[ i ] ).Error;
                ( (GarvevexItem)resolvedItems[ i ] ).Reference = new FdbReference( oldObjReferences[ i ] );
            }

            return resolvedItems;
        }

        /// <summary>
        /// Performs a multi-class/attribute read similar to the FDB view procedure.
        /// </summary>
        /// <param name="objectRef">The itemid for an object to read from.</param>
        /// <param name="attrNos">The itemids of the requested attributes.</param>
        /// <param name="attrOnlineNos">The itemids of attributes read from the online device.</param>
        /// <param name="attrElements">The itemids of the elements for the requested attributes.</param>
        /// <returns>List of attribute instances from multiple classes with attributes read in question.</returns>
        protected internal override GarvevexObjects ReadViewAttributes(string objectRef, ushort[] attrNos, ushort[] attrOnlineNos, ushort[] attrElements)
        {
            // Call ReadAttributes to read the online attributes, including those from
            // DiscreteInput and AnalogInput, which cannot be read from the FDB because
            // they have not been configured.

            GarvevexObjects instanceList = FdbRequest.ReadViewAttrs( objectRef, attrNos, attrElements, procs );

            // The user did not request any online attributes, so do not call ReadAttributes because doing 
            // so would read all classes we are interested in.
            if (attrOnlineNos.Length != 0)
            {
                // Only attributes read online are appended, and only to the first object that the
                // database view returned.
                AttributeInstance[] attrs = ReadAttributes(objectRef, attrOnlineNos).Attributes;

                // Append the online attributes obtained from the online device.
                ( (ObjectInstance)instanceList[ 0 ] ).AppendAttributes(attrs);
            }

            return instanceList;
        }

        /// <summary>
        /// Write the specified attributes to the specified object.
        /// </summary>
        /// <param name="objsToWrite">Attributes to write in standard Garvevex 3 object instance
        /// representation.</param>
        /// <returns>The status of the write.</returns>
        protected internal override StatusResult WriteAttributes( params ObjectInstance[] objsToWrite )
        {
            string[] oldObjReferences = new string[ objsToWrite.Length ];
            ObjectInstance[] additionalObjsToWrite = new ObjectInstance[ objsToWrite.Length ];
            int additionalObjCount = 0;

            // Build a list of additional objects to tunnel over the communications
            // this normally occurs to handle special cases where the commissioning diagram
            // should check another attribute.
            for ( int i = 0; i < objsToWrite.Length; i++ )
            {
                // A class with no BACnet mapping is not treated as a device.
                ushort? bacnetClass = ClassCacheManager.CurrentCache.GetBACnetClass( objsToWrite[ i ].Classid );
                bool classIsDevice = bacnetClass.HasValue && bacnetClass.Value == DictionaryEnumHelper.AsUShort( ClassId.Device );

                oldObjReferences[ i ] = objsToWrite[ i ].ReferenceString;
                objsToWrite[ i ].ReferenceString = CommunicationsSetup( objsToWrite[ i ].ReferenceString ).ToString();

                bool exposeToBACnetSpecified = false;
                bool enumStatesTextSpecified = false;
                bool foundEnumStatesTextAndBACnetExposedToWrite = false;
                string hardwareId;

                // Only these six control port status classes take part in the States Text and
                // BACnet Exposed check below.
                bool classIsCommissioningControlPort = objsToWrite[ i ].Classid == (ushort)ClassId.Sf_DigCtlPortMiniStatus ||
                                                        objsToWrite[ i ].Classid == (ushort)ClassId.Sf_DigCtlPortStatus ||
                                                        objsToWrite[ i ].Classid == (ushort)ClassId.Sf_DigCtlPortOverrideStatus ||
                                                        objsToWrite[ i ].Classid == (ushort)ClassId.Sf_AnlgCtlPortMiniStatus ||
                                                        objsToWrite[ i ].Classid == (ushort)ClassId.Sf_AnlgCtlPortStatus ||
                                                        objsToWrite[ i ].Classid == (ushort)ClassId.Sf_AnlgCtlPortOverrideStatus;

                foreach ( var attribute in objsToWrite[ i ].Attributes )
                {
                    //We must Find out if MultiState Digital Output is during editing. We can find for instance StatesText attribute.
                    if ( ( classIsCommissioningControlPort ) && attribute.Id == GarvevexIII.Constants.ClassAttr.StatesText )
                    {
                        // The as cast gives null when the value is not a GarvevexEnum, and reading
                        // ElementId then throws.
                        ushort enumSeId = ( attribute.Value as GarvevexEnum ).ElementId;
                        // yes it is digital multistate so we must check Bacnet exosing and if it is not present we have to add them
                        for ( int j = 0; j < objsToWrite[ i ].Attributes.Length; j++ )
                        {
                            if ( (int)objsToWrite[ i ].Attributes[ j ].Id == (int)GarvevexIII.Constants.ClassAttr.ExposeToBACnet )
                            {
                                exposeToBACnetSpecified = (bool)objsToWrite[ i ].Attributes[ j ].Value;
                                // The flag is set whenever ExposeToBACnet is present in the same
                                // write, whatever its value; exposeToBACnetSpecified carries the
                                // value itself.
                                enumStatesTextSpecified = true;
                            }
                            if ( objsToWrite[ i ].Attributes[ j ].Id == GarvevexIII.Constants.ClassAttr.BACnetEnumNames )
                            {
                                foundEnumStatesTextAndBACnetExposedToWrite = true;
                            }
                        }

                        // States Text written without ExposeToBACnet in the same object is
                        // refused, so the controller and the database never get one without the
                        // other.
                        if ( !enumStatesTextSpecified )
                            throw new GarvevexException( Status.BACnetEnumValueStatesTextMustBeWritten, "States Text and BACnet Exposed must always be written together!" );

                        // BACnet enum names are added only when the point is exposed to BACnet and
                        // the caller did not send them already; otherwise this object needs
                        // nothing more.
                        if ( foundEnumStatesTextAndBACnetExposedToWrite || !exposeToBACnetSpecified )
                        {
                            break;
                        }

                        ControlPort attr = new ControlPort( objsToWrite[ i ].ReferenceString, objsToWrite[ i ].ClassVersion, objsToWrite[ i ].Classid, exposeToBACnetSpecified, enumSeId, "0:0" );

                        GarvevexListOf listOfValues = attr.ValidateEnumModification(this.Fdb);
                        AttributeInstance att = new AttributeInstance( GarvevexIII.Constants.ClassAttr.BACnetEnumNames, listOfValues );

                        // Appending changes the attribute array that the foreach is walking, so
                        // the loop must stop at once after it.
                        objsToWrite[ i ].AppendAttributes( new AttributeInstance[] { att } );
                        break;
                    }

                    //A write to the physical point reference string of a hardware point is also sent
                    //to the hardware reference object, which is resolved from the point reference
                    //string and the component address (depending on the connection is LON or Nae).
                    if ( ( objsToWrite[ i ].Classid == (ushort)ClassId.Sf_MSAnalogInput ||
                           objsToWrite[ i ].Classid == (ushort)ClassId.Sf_MSDiscreteInput ) &&
                        ( attribute.Id == GarvevexIII.Constants.ClassAttr.PhysicalPointReferenceString ||
                          (int)attribute.Id == (int)ClassAttrFdb.ExternalReferenceString ) )
                    {
                        int deviceInstanceFdb, deviceSubnetMsla, deviceNodeMsla, objectInstance, isLN, sigType;

                        // The stored reference is passed because ReferenceString was already
                        // changed to its communications form above.
                        hardwareId = this.Fdb.FDBGetGarvevexHardwareReferenceId(oldObjReferences[ i ], true, out deviceInstanceFdb, out deviceSubnetMsla, out deviceNodeMsla,
                                                                             out objectInstance, out isLN, out sigType );

                        //If Network Automation Signal then we ignore this attribute
                        if ( hardwareId.Equals( Guid.Empty.ToString() ) || sigType == NASignalId )
                        {
                            break;
                        }
                        var attributes = new[] { new AttributeInstance( attribute.Id, attribute.Value ) };

                        // The additional array is sized to objsToWrite.Length, and each object
                        // adds at most one entry because of the break that follows, so it cannot
                        // overflow.
                        additionalObjsToWrite[ additionalObjCount ] = new ObjectInstance( hardwareId, attributes );
                        additionalObjsToWrite[ additionalObjCount ].ReferenceString = CommunicationsSetup( additionalObjsToWrite[ additionalObjCount ].ReferenceString ).ToString();
                        additionalObjCount++;
                        break;
                    }

                    //special treatment of time zone id , when time zone id is different we should do a command set new time zone
                    if ( classIsDevice && (int)attribute.Id == (int)ClassAttrFdb.DeviceTimeZone )
                    {
                        // A device time zone change is handed to the helper, which may change the
                        // object being written; the loop goes on over the other attributes.
                        DeviceTimeZoneHelper.ManageTimeZoneEdit( ( attribute.Value as GarvevexEnum ).ElementId.ToString( CultureInfo.InvariantCulture ), objsToWrite[ i ] );
                    }
                }
            }

            // The requested objects come first and the extra hardware reference objects after
            // them, all sent to the controller in a single write.
            int combinedObjCount = objsToWrite.Length + additionalObjCount;
            ObjectInstance[] combinedObjInstances = new ObjectInstance[ combinedObjCount ];
            int indexCounter = 0;

            for ( int i = 0; i < objsToWrite.Length; i++ )
            {
                combinedObjInstances[ indexCounter ] = objsToWrite[ i ];
                indexCounter++;
            }

            for ( int i = 0; i < additionalObjCount; i++ )
            {
                combinedObjInstances[ indexCounter ] = additionalObjsToWrite[ i ];
                indexCounter++;
            }

            string xmlResult = serviceAdapterInstance.WriteAttributes( combinedObjInstances );
            StatusResult writeStatus = StatusResult.DeserializeWriteResponse( xmlResult );

            // The database is written only after the controller accepts the change. If the
            // controller refuses it, the references are not restored and the database is left as
            // it was.
            if ( writeStatus.Code == Status.Good )
            {
                for ( int i = 0; i < objsToWrite.Length; i++ )
                {
                    // Restore the database references before the Fdb write; the extra hardware
                    // objects are sent only to the controller.
                    objsToWrite[ i ].ReferenceString = oldObjReferences[ i ];
                }

                FdbAttributeWriter writer = new FdbAttributeWriter( Fdb );
                writeStatus = writer.WriteAttributes( objsToWrite );
                // When the database write fails, the controller already holds the change, so the
                // note tells the user how to bring the two back in step.
                if ( writeStatus.Code != Status.Good )
                {
                    writeStatus.Note = "There was a problem applying the changes made during Commissioning to the CAF. They were successfully applied to the controller. "
                                    + "We suggest that you upload to get your changes into a CAF file.\n" + writeStatus.Note;
                }
            }

            return writeStatus;
        }

        /// <summary>
        /// Create a new object with the given ison. No supported on commissioning diagram
        /// </summary>
        /// <param name="createObject">ISON of ObjectInstance.</param>
        /// <returns>Instance number of the created object relative to the parent containing status (createdCount).</returns>
        protected internal override StatusResult CreateObject( ObjectInstance createObject )
        {
            // Objects cannot be created from the commissioning diagram.
            throw new Exception( "Not supported" );
        }

        /// <summary>
        /// Deletes all items specified such as Objects and their extended classes uisng the 
        /// procedures.
        /// </summary>
        /// <param name="reference">Reference for a single item.</param>
        protected internal override StatusResult DeleteItem( string reference )
        {
            // Items cannot be deleted from the commissioning diagram.
            throw new Exception( "Not supported" );
        }
    }
}
