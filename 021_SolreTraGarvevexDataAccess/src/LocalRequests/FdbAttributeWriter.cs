/*
 * Writes a batch of attribute changes to the FDB as one "<objects>" XML document, sent through a
 * single WritePropertyMultiple call. WriteAttributes opens and ends a transaction unless the
 * wrapper already has one, then calls Write. Write first merges objects that share a
 * ReferenceString. It then applies rules by class id: it mirrors some attributes onto a linked
 * hardware object, derives extra attributes, checks combinations and can reject the batch. It also
 * handles device time zones, and may add ancestor objects flagged with attribute 3373. Text values
 * of attributes 46, 4 and 110 are cut to StateTextLength before each object is serialized.
 */
#region Using Directives

using SolreTra.Garvevex.DataAccess.ClassExtensions;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.GarvevexIII.Constants;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Xml;

#endregion Using Directives

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Keeps no per-call state in fields; everything a write needs lives in locals of Write, so the
    /// only shared state is the stored-procedure wrapper and whatever transaction is set on it.
    /// </summary>
    internal class FdbAttributeWriter
    {
        #region Constructors

        /// <summary>
        /// Both fields hold the same wrapper object: procs reaches it through IFdbStoredProcedures
        /// for the transaction calls and reads, while fdb is used for wrapper members such as
        /// HasTransaction, the hardware lookups and WritePropertyMultiple.
        /// </summary>
        internal FdbAttributeWriter( FdbStoredProcWrapper storedProcs )
        {
            fdb = storedProcs;
            procs = storedProcs;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Copies the collection by index into an array in the same order, which matters because
        /// Write merges duplicates into the first object seen with a given ReferenceString.
        /// </summary>
        internal StatusResult WriteAttributes( GarvevexObjects objsToWrite )
        {
            ObjectInstance[] objarr = new ObjectInstance[objsToWrite.Count];
            for( int i = 0; i < objsToWrite.Count; i++ )
            {
                objarr[i] = objsToWrite[i];
            }
            return WriteAttributes( objarr );
        }

        internal StatusResult WriteAttributes( params ObjectInstance[] objsToWrite )
        {
            // When a transaction is already set on the wrapper, Write runs inside it; this method
            // then neither commits nor rolls back, and any GarvevexException thrown by Write
            // reaches the caller instead of being turned into a StatusResult.
            if( fdb.HasTransaction )
            {
                return Write( objsToWrite );
            }
            StatusResult result = new StatusResult( Status.NoError );
            bool transactionError = false;
            // The new transaction is set on the wrapper before Write runs, so the reads and the
            // final WritePropertyMultiple inside Write go through the wrapper while it is set.
            SqlTransaction transaction = procs.FDBBeginTransaction();
            procs.FDBSetTransaction( transaction );
            try
            {
                result = Write( objsToWrite );
                // A returned error code counts as a failure just like an exception. For example,
                // Write returns status 33320 when a filter rule on class 240 fails, and the
                // finally block then rolls the whole batch back.
                if( result.Code != Status.NoError )
                {
                    transactionError = true;
                    Trace.WriteLine( TraceLevel.Warning, result.Code + "\n" + result.Note, className, "Write" );
                }
            }
            catch( GarvevexException me )
            {
                // Exceptions of this type carry their own status, which ToStatusResult keeps. One
                // case is Write throwing BACnetEnumValueStatesTextMustBeWritten when attribute 931
                // is written without 3807.
                transactionError = true;
                result = me.ToStatusResult();
                Trace.WriteLine( TraceLevel.Warning, me.ToString(), className, "Write" );
            }
            catch( Exception e )
            {
                transactionError = true;
                // Any other exception is reported as status 1023, and Note holds the full
                // exception text, including its stack trace.
                result.Code = (Status)1023;
                result.Note = e.ToString();
                Trace.WriteLine( TraceLevel.Warning, e.ToString(), className, "Write" );
            }
            finally
            {
                // Runs on every path, so the transaction begun above is always ended. Any failure
                // flagged in the try or catch blocks rolls it back; otherwise it is committed.
                if( transactionError )
                {
                    procs.FDBRollbackTransaction( transaction );
                }
                else
                {
                    procs.FDBCommitTransaction( transaction );
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the XML for the whole batch and sends it in one call. Validation failures return
        /// a StatusResult or throw before anything is sent. Hardware objects get their XML appended
        /// just before the XML of the object that caused them.
        /// </summary>
        private StatusResult Write( params ObjectInstance[] objsToWrite )
        {
            StatusResult result = new StatusResult( Status.NoError );
            List<ObjectInstance> objList = new List<ObjectInstance>();
            // Merges duplicates by ReferenceString into their first occurrence. For example,
            // inputs A{x}, B{y}, A{z} leave objList as [A{x,z}, B{y}], and the first A object
            // itself receives z through AppendAttributes.
            foreach( ObjectInstance objToWrite in objsToWrite )
            {
                bool isNewObj = true;
                foreach( ObjectInstance tempObj in objList )
                {
                    if( tempObj.ReferenceString == objToWrite.ReferenceString )
                    {
                        tempObj.AppendAttributes( objToWrite.Attributes );
                        isNewObj = false;
                        break;
                    }
                }
                if( isNewObj )
                {
                    objList.Add( objToWrite );
                }
            }
            // The capacity of 100 characters per input object is only an initial size hint; the
            // builder grows as needed.
            StringBuilder sb = new StringBuilder( "<objects>", objsToWrite.Length * 100 );
            // deviceType and sHardwareRefId are declared outside the object loop, so a value set
            // by one object's hardware lookup stays in place until a later lookup overwrites it.
            // The hardwareOut values are only received to satisfy the lookup signature, and nprop
            // is read only in the branch for classes 555 and 556.
            int deviceType = 0;
            int hardwareOut2, hardwareOut3, hardwareOut4, hardwareOut5;
            int nprop;
            string sHardwareRefId = null;
            // Set when any object in the batch writes attribute 3807 as false; after the write it
            // triggers CleanupBACnetExposedItems.
            bool botAppRestartRequired = false;
            // Stays empty until some object's detection returns ancestors. Those ancestors are
            // appended after all objects.
            ArrayList lmeObjects = new ArrayList( 0 );
            foreach( ObjectInstance obj in objList )
            {
                ushort? nClassId = ClassCacheManager.CurrentCache.GetBACnetClass( obj.Classid );
                // An object whose class maps through the cache to ClassId.Device counts as a
                // device write. Such objects skip ancestor detection and reach the time-zone
                // branch below, unless an earlier branch already matched their class id.
                bool isLMEfdbWrite = nClassId.HasValue && nClassId.Value == ClassId.Device.AsUShort();
                // Detection runs for each object only while nothing has been found yet. At most
                // one object's ancestors are added per batch: those of the first object whose
                // check returns a non-empty list.
                if( lmeObjects.Count == 0 && !isLMEfdbWrite )
                {
                    lmeObjects = DetectLMEUserModification( obj );
                }
                // The branches below are exclusive and are tried in order: these six class ids,
                // then the two in isBIO_AV, then class 240, then device writes.
                bool isBIO = obj.Classid == ( (ClassId)528 ).AsUShort() || obj.Classid == ( (ClassId)526 ).AsUShort() || obj.Classid == ( (ClassId)529 ).AsUShort() || obj.Classid == ( (ClassId)527 ).AsUShort() || obj.Classid == ( (ClassId)530 ).AsUShort() || obj.Classid == ( (ClassId)531 ).AsUShort();
                bool isBIO_AV = obj.Classid == ( (ClassId)556 ).AsUShort() || obj.Classid == ( (ClassId)555 ).AsUShort();
                if( isBIO )
                {
                    bool updateHardwarePoint = false;
                    bool bacnetExposed = false;
                    bool statuTextAttributesExist = false;
                    AttributeInstance BACnetStateText = null;
                    bool BACnetExposedAttrWasFound = false;
                    // These flags live across all attributes of one object. A 3807 attribute seen
                    // before 931 has already set statuTextAttributesExist and bacnetExposed by the
                    // time the 931 case reads them. statuTextAttributesExist tracks attribute
                    // 3807, and BACnetExposedAttrWasFound tracks attribute 110.
                    foreach( AttributeInstance attr in obj.Attributes )
                    {
                        switch( attr.Id )
                        {
                            case (ClassAttr)117:
                            case (ClassAttr)661:
                            case (ClassAttr)931:
                                // long.MaxValue is only a placeholder; the start tick is read and
                                // used only when verbose tracing is on.
                                long enumTickCount = long.MaxValue;
                                if( CCTConfiguration.TraceVerbose )
                                {
                                    enumTickCount = PerformanceTimer.CurrentTicks;
                                }
                                // The linked hardware object is looked up through ParentRef, and
                                // only when the parent's class is 555 or 556. A result other than
                                // the empty-Guid string means a hardware object exists and should
                                // receive the change.
                                if( obj.ParentClassId == 555 || obj.ParentClassId == 556 )
                                {
                                    sHardwareRefId = fdb.FDBGetGarvevexHardwareReferenceId( obj.ParentRef, true, out deviceType, out hardwareOut2, out hardwareOut3, out hardwareOut4, out hardwareOut5, out nprop );
                                    if( sHardwareRefId.CompareTo( Guid.Empty.ToString() ) != 0 )
                                    {
                                        updateHardwarePoint = true;
                                    }
                                }
                                // For attribute 931, attribute 74 is added with one more than the
                                // state count of the enum set. For example, GetStatesCount
                                // returning 3 yields 74 = 4.
                                if( (int)attr.Id == 931 )
                                {
                                    ushort enumSetId = ( (CustomSerializableGarvevexEnum)attr.Value ).ElementId;
                                    ushort numberOfStates = procs.GetStatesCount( enumSetId );
                                    ++numberOfStates;
                                    AttributeInstance numberOfStatesAttr = new AttributeInstance( (ClassAttr)74, numberOfStates );
                                    obj.AppendAttributes( new AttributeInstance[]{
                                        numberOfStatesAttr
                                    } );
                                    // Scans the object's attributes, including the 74 just
                                    // appended, for 3807 (taking its bool as bacnetExposed) and
                                    // 110 (keeping a reference to it). The scan is skipped only
                                    // when an earlier 3807 case already found both.
                                    if( !statuTextAttributesExist || !BACnetExposedAttrWasFound )
                                    {
                                        for( int i = 0; i < obj.Attributes.Length; i++ )
                                        {
                                            if( (int)obj.Attributes[i].Id == 3807 )
                                            {
                                                bacnetExposed = (bool)obj.Attributes[i].Value;
                                                statuTextAttributesExist = true;
                                            }
                                            if( obj.Attributes[i].Id == (ClassAttr)110 )
                                            {
                                                BACnetStateText = obj.Attributes[i];
                                                BACnetExposedAttrWasFound = true;
                                            }
                                        }
                                    }
                                    // Attribute 931 requires 3807 in the same object. Without it
                                    // the method throws and no XML is sent.
                                    if( !statuTextAttributesExist )
                                    {
                                        throw new GarvevexException( Status.BACnetEnumValueStatesTextMustBeWritten, "States Text and BACnet Exposed must always be written together!" );
                                    }
                                    // When 110 was not supplied, ValidateEnumModification produces
                                    // the list from the enum set and the exposure flag, and the
                                    // result is appended to the object.
                                    if( !BACnetExposedAttrWasFound )
                                    {
                                        ControlPort port = new ControlPort( obj.ReferenceString, obj.ClassVersion, obj.Classid, bacnetExposed, enumSetId, "0:0" );
                                        GarvevexListOf newStateText = port.ValidateEnumModification( fdb );
                                        BACnetStateText = new AttributeInstance( (ClassAttr)110, newStateText );
                                        obj.AppendAttributes( new AttributeInstance[]{
                                            BACnetStateText
                                        } );
                                    }
                                    // BACnetStateText here refers to the 110 attribute held by the
                                    // object, whether found or appended. Replacing its value
                                    // therefore changes what the object itself serializes when it
                                    // is not exposed.
                                    if( !bacnetExposed )
                                    {
                                        BACnetStateText.Value = new GarvevexListOf( 0 );
                                    }
                                    if( updateHardwarePoint )
                                    {
                                        ushort old;
                                        // old receives the enum set id that the hardware object
                                        // currently has, for comparison with the one being
                                        // written.
                                        fdb.FDBGetHardwareObjectEnumSetId( sHardwareRefId, enumSetId, out old );
                                        AttributeInstance[] hardwareAttributes;
                                        if( old == enumSetId )
                                        {
                                            // With the same enum set, the hardware gets 931, 74
                                            // and 110. When the 110 list is empty, for example
                                            // because it was cleared as unexposed above, a list
                                            // generated with exposed true is used. That new
                                            // attribute goes only to the hardware object; the
                                            // source object keeps its empty list.
                                            if( ( (GarvevexListOf)BACnetStateText.Value ).Count <= 0 )
                                            {
                                                ControlPort port = new ControlPort( obj.ReferenceString, obj.ClassVersion, obj.Classid, true, enumSetId, "0:0" );
                                                GarvevexListOf newStateText = port.ValidateEnumModification( fdb );
                                                BACnetStateText = new AttributeInstance( (ClassAttr)110, newStateText );
                                            }
                                            hardwareAttributes = new AttributeInstance[]{
                                                attr,
                                                numberOfStatesAttr,
                                                BACnetStateText
                                            };
                                        }
                                        else
                                        {
                                            // With a different enum set, the hardware keeps its
                                            // old set. It receives 931 with that set, plus 46 and
                                            // 4 taken from column 1 of rows 0 and 1 of the old
                                            // set's enum values. This indexing throws if fewer
                                            // than two rows come back.
                                            DataSet enums = fdb.FDBGetEnumValues( old, -1, "" );
                                            AttributeInstance hardwareWashoutEnumSetId = new AttributeInstance( (ClassAttr)931, new CustomSerializableGarvevexEnum( (ushort)801, old ) );
                                            AttributeInstance hardwareOverrideValueToClear = new AttributeInstance( (ClassAttr)46, enums.Tables[0].Rows[0].ItemArray[1] );
                                            AttributeInstance hardwareOverrideStatus = new AttributeInstance( (ClassAttr)4, enums.Tables[0].Rows[1].ItemArray[1] );
                                            hardwareAttributes = new AttributeInstance[]{
                                                hardwareWashoutEnumSetId,
                                                hardwareOverrideValueToClear,
                                                hardwareOverrideStatus
                                            };
                                        }
                                        ObjectInstance hardwareObj = new ObjectInstance( sHardwareRefId, hardwareAttributes );
                                        // Cuts the text values of 46, 4 and each 110 element to
                                        // StateTextLength before the hardware object's XML is
                                        // appended ahead of its source object.
                                        TruncateTextAttributes( hardwareAttributes );
                                        sb.Append( hardwareObj.Serialize() );
                                    }
                                }
                                else if( updateHardwarePoint )
                                {
                                    // Attributes 117 and 661 are copied alone onto the linked
                                    // hardware object. The only exception is 661 when the
                                    // looked-up deviceType is 243.
                                    if( (int)attr.Id != 661 || deviceType != 243 )
                                    {
                                        ObjectInstance hardwareObj = new ObjectInstance( sHardwareRefId, new AttributeInstance[]{
                                            attr
                                        } );
                                        sb.Append( hardwareObj.Serialize() );
                                    }
                                }
                                if( CCTConfiguration.TraceVerbose )
                                {
                                    double diff = PerformanceTimer.ComputeTickDelta( enumTickCount, PerformanceTimer.CurrentTicks ) / 1000d;
                                    Trace.WriteLine( TraceLevel.Verbose, String.Format( "Enum/Float I/O update completed in: {0} ms.", diff.ToString( "######.#" ) ), className, "WriteAttributes" );
                                }
                                break;
                            // Writing 3807 as false marks the batch for CleanupBACnetExposedItems
                            // after the write, whatever the class.
                            case (ClassAttr)3807:
                                bool bacnetValue = (bool)attr.Value;
                                if( !bacnetValue )
                                {
                                    botAppRestartRequired = true;
                                }
                                if( 528 == obj.Classid || 529 == obj.Classid )
                                {
                                    // This block is skipped when a 931 case earlier in this object
                                    // already set statuTextAttributesExist. Here stateTextWasFound
                                    // tracks attribute 931. Without 931, exposed false adds an
                                    // empty 110 list, while exposed true throws.
                                    if( !statuTextAttributesExist )
                                    {
                                        statuTextAttributesExist = true;
                                        bacnetExposed = bacnetValue;
                                        bool stateTextWasFound = false;
                                        for( int i = 0; i < obj.Attributes.Length; i++ )
                                        {
                                            if( (int)obj.Attributes[i].Id == 931 )
                                            {
                                                stateTextWasFound = true;
                                            }
                                            if( obj.Attributes[i].Id == (ClassAttr)110 )
                                            {
                                                BACnetStateText = obj.Attributes[i];
                                                BACnetExposedAttrWasFound = true;
                                            }
                                        }
                                        if( !stateTextWasFound )
                                        {
                                            if( !bacnetValue )
                                            {
                                                BACnetStateText = new AttributeInstance( (ClassAttr)110, new GarvevexListOf( 0 ) );
                                                obj.AppendAttributes( new AttributeInstance[]{
                                                    BACnetStateText
                                                } );
                                            }
                                            else
                                            {
                                                throw new GarvevexException( Status.BACnetEnumValueStatesTextMustBeWritten, "States Text and BACnet Exposed must always be written together!" );
                                            }
                                        }
                                    }
                                }
                                // For classes 530 and 531, exposed true forces enum set 90 through
                                // attribute 931. Attributes 46 and 4 are then filled from column 1
                                // of rows 0 and 1 of set 90's enum values, but only when the batch
                                // does not already write them.
                                if( obj.Classid == 530 || obj.Classid == 531 )
                                {
                                    if( bacnetValue )
                                    {
                                        AttributeInstance enumSetIdAttr = new AttributeInstance( (ClassAttr)931, new CustomSerializableGarvevexEnum( (ushort)90, (ushort)90 ) );
                                        obj.AppendAttributes( new AttributeInstance[]{
                                            enumSetIdAttr
                                        } );
                                        DataSet enums = fdb.FDBGetEnumValues( 90, -1, "" );
                                        bool overrideValueToClearWriteInQueue = false;
                                        bool overrideStatusWriteInQueue = false;
                                        for( int i = 0; i < obj.Attributes.Length; i++ )
                                        {
                                            if( obj.Attributes[i].Id == (ClassAttr)46 )
                                            {
                                                overrideValueToClearWriteInQueue = true;
                                            }
                                            if( obj.Attributes[i].Id == (ClassAttr)4 )
                                            {
                                                overrideStatusWriteInQueue = true;
                                            }
                                        }
                                        if( !overrideValueToClearWriteInQueue )
                                        {
                                            AttributeInstance overrideValueToClear = new AttributeInstance( (ClassAttr)46, enums.Tables[0].Rows[0].ItemArray[1] );
                                            obj.AppendAttributes( new AttributeInstance[]{
                                                overrideValueToClear
                                            } );
                                        }
                                        if( !overrideStatusWriteInQueue )
                                        {
                                            AttributeInstance overrideStatus = new AttributeInstance( (ClassAttr)4, enums.Tables[0].Rows[1].ItemArray[1] );
                                            obj.AppendAttributes( new AttributeInstance[]{
                                                overrideStatus
                                            } );
                                        }
                                    }
                                }
                                break;
                            case (ClassAttr)748:
                                object[] bacoidComponents = ( (GarvevexStruct)attr.Value ).ToArray();
                                // The fourth component of attribute 748's struct must be a
                                // GarvevexBACoid with ClassNumber 8. Otherwise Write returns
                                // status 411 naming the object and property 748, and nothing is
                                // sent, including hardware XML already built.
                                if( ( (GarvevexBACoid)bacoidComponents[3] ).ClassNumber != (ushort)8 )
                                {
                                    result.Code = (Status)411;
                                    result.Note = "Device bacoid must have a class id of device";
                                    result.FailedObject = obj.ReferenceString;
                                    result.FailedProperty = 748;
                                    return result;
                                }
                                break;
                        }
                    }
                }
                else if( isBIO_AV )
                {
                    // For attributes 28 and 2390, the hardware is looked up through the object's
                    // own reference. The value is copied into a new attribute on that hardware
                    // object only when the lookup result is not the empty-Guid string and nprop
                    // differs from NASignalId.
                    foreach( AttributeInstance attr in obj.Attributes )
                    {
                        switch( attr.Id )
                        {
                            case (ClassAttr)28:
                            case (ClassAttr)2390:
                                long analogTickCount = long.MaxValue;
                                if( CCTConfiguration.TraceVerbose )
                                {
                                    analogTickCount = PerformanceTimer.CurrentTicks;
                                }
                                sHardwareRefId = fdb.FDBGetGarvevexHardwareReferenceId( obj.ReferenceString, true, out deviceType, out hardwareOut2, out hardwareOut3, out hardwareOut4, out hardwareOut5, out nprop );
                                if( !sHardwareRefId.Equals( Guid.Empty.ToString() ) && nprop != NASignalId )
                                {
                                    AttributeInstance[] attribs = new AttributeInstance[]{
                                        new AttributeInstance(attr.Id, attr.Value)
                                    };
                                    ObjectInstance hardwareObj = new ObjectInstance( sHardwareRefId, attribs );
                                    sb.Append( hardwareObj.Serialize() );
                                }
                                if( CCTConfiguration.TraceVerbose )
                                {
                                    double diff = PerformanceTimer.ComputeTickDelta( analogTickCount, PerformanceTimer.CurrentTicks ) / 1000d;
                                    Trace.WriteLine( TraceLevel.Verbose, String.Format( "Sensor/Control pt hardware object attribute update completed in: {0} ms.", diff.ToString( "######.#" ) ), className, "WriteAttributes" );
                                }
                                break;
                            default:
                                break;
                        }
                    }
                }
                else if( obj.Classid == ( (ClassId)240 ).AsUShort() )
                {
                    // For class 240, the loop collects which of 722, 3542 and 118 are written, the
                    // bool values of 722 and 3542, and a written 3407 filter setup. No check runs
                    // when none of the three flags is set.
                    bool antiSpikeAttributeWritten = false;
                    bool lowpassFilterAttributedWritten = false;
                    bool updateIntervalAttributedWritten = false;
                    GarvevexEnum filterSetup = null;
                    string antiSpikeMessage = string.Empty;
                    bool antiSpikeValue = false;
                    bool lowpassFilterValue = false;
                    foreach( AttributeInstance attr in obj.Attributes )
                    {
                        switch( attr.Id )
                        {
                            case (ClassAttr)722:
                                antiSpikeAttributeWritten = true;
                                antiSpikeValue = (bool)attr.Value;
                                break;
                            case (ClassAttr)3542:
                                lowpassFilterAttributedWritten = true;
                                lowpassFilterValue = (bool)attr.Value;
                                break;
                            case (ClassAttr)3407:
                                filterSetup = (GarvevexEnum)attr.Value;
                                break;
                            case (ClassAttr)118:
                                updateIntervalAttributedWritten = true;
                                break;
                        }
                    }
                    if( antiSpikeAttributeWritten || lowpassFilterAttributedWritten || updateIntervalAttributedWritten )
                    {
                        // When the batch does not write 3407, its current value is read from the
                        // database. It is taken from the first object's first attribute in the
                        // returned XML.
                        if( filterSetup == null )
                        {
                            XmlDocument xmlFetch = new XmlDocument();
                            procs.FDBReadAttributes( obj.ReferenceString, new ushort[]{
                                3407
                            }, xmlFetch );
                            ObjectInstance filterSetupInst = GarvevexObjects.Deserialize( xmlFetch.OuterXml )[0];
                            filterSetup = (CustomSerializableGarvevexEnum)filterSetupInst.Attributes[0].Value;
                        }
                        // Only the first failing rule is reported. Example: writing 118 while the
                        // filter setup ElementId is 2 fails the third rule, because only ElementId
                        // 3 or 4 allows it. Writing 722 as false passes only with ElementId 4.
                        if( antiSpikeAttributeWritten && filterSetup.ElementId != 4 && !antiSpikeValue )
                        {
                            antiSpikeMessage = "Anti Spike must be True unless Filter Setup is Custom";
                        }
                        else if( lowpassFilterAttributedWritten && filterSetup.ElementId != 4 && !lowpassFilterValue )
                        {
                            antiSpikeMessage = "Lowpass Filter Enable must be True unless Filter Setup is Custom";
                        }
                        else if( updateIntervalAttributedWritten && ( filterSetup.ElementId != 3 && filterSetup.ElementId != 4 ) )
                        {
                            antiSpikeMessage = "Update Interval cannot be written unless Filter Setup is VAV Flow Control or Custom";
                        }
                        if( antiSpikeMessage != string.Empty )
                        {
                            return new StatusResult( (Status)33320, antiSpikeMessage );
                        }
                    }
                }
                else if( isLMEfdbWrite )
                {
                    // For each attribute of a device write, all attributes are rescanned for 119,
                    // 1017, 1093, 988 and 1040. When 32583 is reached and all five are present,
                    // the loop ends without calling the helper. Otherwise ManageTimeZoneEdit
                    // receives the ElementId as a string; for example, a batch with 32583 and only
                    // 119 calls it.
                    foreach( AttributeInstance attribute in obj.Attributes )
                    {
                        bool tzNameAttrBeingWritten = false;
                        bool tzProtocolCodeAttrBeingWritten = false;
                        bool tzOffsetAttrBeingWritten = false;
                        bool tzObservesDSTAttrBeingWritten = false;
                        bool tzRegionAttrBeingWritten = false;
                        foreach( AttributeInstance temp in obj.Attributes )
                        {
                            switch( temp.Id )
                            {
                                case (ClassAttr)119:
                                    {
                                        tzNameAttrBeingWritten = true;
                                        break;
                                    }
                                case (ClassAttr)1017:
                                    {
                                        tzProtocolCodeAttrBeingWritten = true;
                                        break;
                                    }
                                case (ClassAttr)1093:
                                    {
                                        tzOffsetAttrBeingWritten = true;
                                        break;
                                    }
                                case (ClassAttr)988:
                                    {
                                        tzObservesDSTAttrBeingWritten = true;
                                        break;
                                    }
                                case (ClassAttr)1040:
                                    {
                                        tzRegionAttrBeingWritten = true;
                                        break;
                                    }
                                default:
                                    break;
                            }
                        }
                        if( (int)attribute.Id == 32583 )
                        {
                            if( tzNameAttrBeingWritten && tzProtocolCodeAttrBeingWritten && tzOffsetAttrBeingWritten && tzObservesDSTAttrBeingWritten && tzRegionAttrBeingWritten )
                            {
                                // Leaves the outer loop over the device's attributes, so
                                // attributes after 32583 are not examined.
                                break;
                            }
                            else
                            {
                                //Manages the code required to write out the time zone.
                                DeviceTimeZoneHelper.ManageTimeZoneEdit( ( attribute.Value as GarvevexEnum ).ElementId.ToString(), obj );
                            }
                        }
                    }
                }
                // Each merged object reaches this point whatever branch it took, unless validation
                // returned or threw. Its text attributes are truncated and its XML follows any
                // hardware XML appended for it.
                TruncateTextAttributes( obj.Attributes );
                sb.Append( obj.Serialize() );
            }
            // Ancestor objects carry only attribute 3373 = true, so they go into the XML without
            // truncation.
            foreach( ObjectInstance obj in lmeObjects )
            {
                sb.Append( obj.Serialize() );
            }
            sb.Append( "</objects>" );
            XmlDocument xml = new XmlDocument();
            // Parsing the built string as XML checks that it is well formed before anything is
            // sent; LoadXml throws XmlException otherwise.
            xml.LoadXml( sb.ToString() );
            StatusResult status = fdb.WritePropertyMultiple( xml.DocumentElement );
            // Cleanup runs whenever some 3807 was written false, whatever status
            // WritePropertyMultiple returned.
            if( botAppRestartRequired )
            {
                fdb.CleanupBACnetExposedItems();
            }
            return status;
        }

        /// <summary>
        /// Changes values in place. Attributes 46 and 4 are truncated directly. For 110, each
        /// element of a GarvevexListOf is truncated, while a 110 value of any other type is left as
        /// it is.
        /// </summary>
        internal static void TruncateTextAttributes( IEnumerable<AttributeInstance> attributes )
        {
            foreach( AttributeInstance attr in attributes )
            {
                if( attr.Id == (ClassAttr)46 || attr.Id == (ClassAttr)4 )
                {
                    attr.Value = TruncateTextAttribute( attr.Value );
                }
                else if( attr.Id == (ClassAttr)110 )
                {
                    GarvevexListOf list = attr.Value as GarvevexListOf;
                    if( list != null )
                    {
                        for( int i = 0; i < list.Count; i++ )
                        {
                            list[i] = TruncateTextAttribute( list[i] );
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only strings longer than StateTextLength change. For example, a 45-character string
        /// comes back as its first 40 characters. A 40-character string, null or a non-string value
        /// is returned unchanged.
        /// </summary>
        internal static object TruncateTextAttribute( object value )
        {
            string s = value as string;
            if( s != null && s.Length > StateTextLength )
            {
                return s.Remove( StateTextLength );
            }
            return value;
        }

        /// <summary>
        /// Returns the ancestors to flag when a write counts as a user modification, or an empty
        /// list otherwise. The listed classes are never flagged.
        /// </summary>
        private ArrayList DetectLMEUserModification( ObjectInstance objToWrite )
        {
            ArrayList lmeList = new ArrayList( 0 );
            switch( (ClassId)objToWrite.Classid )
            {
                //Never flag the following objects
                case (ClassId)163:
                case (ClassId)164:
                case (ClassId)166:
                case (ClassId)167:
                case (ClassId)239:
                case (ClassId)240:
                case (ClassId)241:
                case (ClassId)242:
                case (ClassId)243:
                case (ClassId)251:
                case (ClassId)555:
                case (ClassId)556:
                case (ClassId)575:
                case (ClassId)628:
                    {
                        return lmeList;
                    }
                default:
                    {
                        break;
                    }
            }
            bool lmeModified = false;
            // Checks attributes in order and stops at the first modifying one. Ignored ids leave
            // the flag unchanged, 3373 returns an empty list at once, and any unlisted id counts
            // as a modification. This makes the outcome depend on order: 3373 placed after an
            // unlisted attribute is never reached.
            foreach( AttributeInstance attr in objToWrite.Attributes )
            {
                switch( attr.Id )
                {
                    case (ClassAttr)931:
                        {
                            //We need to do a query for all current values of 931 if we are actually writing out a value for 931, since for the enumgets, we are writing out the LME status right after the
                            //user modifies the point.
                            if( objToWrite.IsEnumElement )
                            {
                                // For enum elements, the stored 931 value is read so that a write
                                // of the same enum set is not counted as a modification. This cast
                                // reaches the same wrapper as procs.
                                XmlDocument xmlFetch = new XmlDocument();
                                // Read Database
                                ( (IFdbStoredProcedures)fdb ).FDBReadAttributes( objToWrite.ReferenceString, new ushort[]{
                                    931
                                }, xmlFetch );
                                // Deserialize
                                ObjectInstance databaseEnumSetNode = GarvevexObjects.Deserialize( new XmlNodeReader( xmlFetch.DocumentElement ) )[0];
                                ushort enumSetDatabase = ( (CustomSerializableGarvevexEnum)databaseEnumSetNode.Attributes[0].Value ).ElementId;
                                ushort enumSetNew = ( (CustomSerializableGarvevexEnum)attr.Value ).ElementId;
                                if( enumSetDatabase != enumSetNew )
                                {
                                    lmeModified = true;
                                }
                            }
                            break;
                        }
                    case (ClassAttr)28:
                    case (ClassAttr)110:
                    case (ClassAttr)2390:
                    case (ClassAttr)3117:
                    case (ClassAttr)3118:
                    case (ClassAttr)3162:
                    case (ClassAttr)3184:
                    case (ClassAttr)3365:
                    case (ClassAttr)3375:
                    case (ClassAttr)3383:
                    case (ClassAttr)3384:
                    case (ClassAttr)3461:
                    case (ClassAttr)3632:
                    case (ClassAttr)3634:
                    case (ClassAttr)3670:
                    case (ClassAttr)3807:
                        {
                            // Ignore if HW attr
                            break;
                        }
                    case (ClassAttr)3373:
                        {
                            //Ignore if we are writing out LME modified.
                            return lmeList;
                        }
                    default:
                        {
                            lmeModified = true;
                            break;
                        }
                }
                if( lmeModified )
                {
                    break;
                }
            }
            //If the object was modified, mark its qualifying ancestors as LME modified and add them to the list of objects we are writing out.
            if( lmeModified )
            {
                // Produces the ancestor objects to append, each setting attribute 3373 to true.
                lmeList = MarkAncestorsModified( objToWrite.ReferenceString );
            }
            return lmeList;
        }

        /// <summary>
        /// Builds one object per qualifying ancestor row. The first row of GetFqrAncestors is
        /// skipped, and only rows whose ClassId is 536 or 575 qualify. For example, rows with
        /// classes 100, 575 and 200 yield a single object, for the 575 row, using its tItemId.
        /// </summary>
        private ArrayList MarkAncestorsModified( string objReference )
        {
            ArrayList lmeObjects = new ArrayList();

            DataSet ancestors = fdb.GetFqrAncestors( objReference );
            int nRowCount = ancestors.Tables[0].Rows.Count;
            DataRowCollection dataRowCollection = ancestors.Tables[0].Rows;
            for( int i = 1; i < nRowCount; i++ )
            {
                // The ClassId column is unboxed as int before narrowing to ushort, so a column of
                // any other type throws InvalidCastException.
                ClassId ancestorClassId = (ClassId)(ushort)(int)dataRowCollection[i]["ClassId"];
                if( 536 == (int)ancestorClassId || 575 == (int)ancestorClassId )
                {
                    string sAncestorReference = dataRowCollection[i]["tItemId"].ToString();
                    lmeObjects.Add( new ObjectInstance( sAncestorReference, new AttributeInstance[]{
                    new AttributeInstance( (ClassAttr)3373, true )
                } ) );
                }
            }
            return lmeObjects;
        }

        #endregion Methods

        #region Fields

        /// <summary>
        /// Passed as the source name in every trace line this class writes.
        /// </summary>
        private const string className = "FdbAttributeWriter";
        private readonly FdbStoredProcWrapper fdb;
        private readonly IFdbStoredProcedures procs;
        /// <summary>
        /// Maximum length kept for text values of attributes 46, 4 and each 110 element.
        /// </summary>
        private const int StateTextLength = 40;
        /// <summary>
        /// Compared with the nprop value from the hardware lookup; a matching value stops analog
        /// attributes from being copied to hardware.
        /// </summary>
        private const int NASignalId = 61;

        #endregion Fields
    }
}
