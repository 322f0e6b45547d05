' Defines the element and attribute names, class IDs and property IDs used to build CAF object
' XML, plus helpers that insert and look up property elements under an object element. PutProperty
' keeps an object's property children in order: the item-reference property first, then the rest
' by ascending numeric id. HasProperty checks for a direct property child by id, using an XPath
' that needs a namespace manager with the caf prefix registered. Both helpers catch their errors
' and show them in a message box through ErrHnd, then return their default result (Nothing or
' False).
Option Explicit On
Imports System.Xml
Imports Garvevex.FCAccess

Public Module mCAF_XML
#Region " Members "

  Friend Const JALBERIO_NAMESPACE As String = "http://solretra.com/GarvevexIII/2002/3/Core"
  ''' <summary>
  ''' Using one fixed culture for number text keeps the XML the same whatever the machine's regional
  ''' settings are.
  ''' </summary>
  Friend pculEnUS As Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US") 'to decimal separator '.'

  'XML node names
  Friend mobjXMLHndl As XMLHandling

  ''' <summary>
  ''' Element names of the object, property and data layers; PutProperty checks an object element
  ''' and its property children against the first two.
  ''' </summary>
  Friend Const XML_NodeName_Object As String = "object"
  Friend Const XML_NodeName_Property As String = "property"
  Friend Const XML_NodeName_Data As String = "data"
  Friend Const XML_NodeName_AttrRef As String = "attrref"

  'data nodes per type
  Friend Const XML_NodeName_Data_Array As String = "array"
  Friend Const XML_NodeName_Data_BACoid As String = "BACoid"
  Friend Const XML_NodeName_Data_Bits As String = "bits"
  Friend Const XML_NodeName_Data_Boolean As String = "boolean"
  Friend Const XML_NodeName_Data_Enum As String = "enum"
  Friend Const XML_NodeName_Data_Float As String = "float"
  Friend Const XML_NodeName_Data_HexBinary As String = "hexBinary"
  Friend Const XML_NodeName_Data_ListOf As String = "listof"
  Friend Const XML_NodeName_Data_ObjRef As String = "objref"
  Friend Const XML_NodeName_Data_String As String = "string"
  Friend Const XML_NodeName_Data_UnsignedByte As String = "unsignedByte"
  Friend Const XML_NodeName_Data_UnsignedLong As String = "unsignedLong"
  Friend Const XML_NodeName_Data_UnsignedShort As String = "unsignedShort"

  Friend Const XML_NodeName_Struct As String = "struct"
  Friend Const XML_NodeName_StructElement As String = "structElement"

  Friend Const XML_AttrName_ClassID As String = "classid"
  Friend Const XML_AttrName_ID As String = "id"
  Friend Const XML_AttrName_ItemRef As String = "ref" 'to reference an item in the item library

  ''' <summary>
  ''' Property elements carry their numeric id in the same "id" attribute as other elements, and
  ''' PutProperty and HasProperty both read it through this name.
  ''' </summary>
  Friend Const XML_AttrName_PropID As String = XML_AttrName_ID
  Friend Const XML_AttrName_ObjectID As String = "objectid"
  Friend Const XML_AttrName_Set As String = "set" 'set members to specify additional property definition information
#End Region

#Region " Structures and Enums "
  ''' <summary>
  ''' Numeric CAF class IDs, with Unknown = -1 for a class that cannot be matched. The alias members
  ''' at the end reuse existing values, so ToString on one of those values may return either name.
  ''' </summary>
  Public Enum CAFObj_ClassIDs
    Unknown = -1

    AI = 0
    AO = 1
    AV = 2
    BI = 3
    BO = 4
    BV = 5
    MV = 19 'Multistate value
    Accumulator = 23
    Device = 8
    Dev_FCBus = 194
    Dev_JCIIOModulesOnSABus = 598
    Dev_LocalDisplOnSABus = 640 '240 x 64 pixels local display on SA Bus
    Dev_RomutecIOModulesOnSABus = 670
    DevNet_RCM = 254
    DevNet_Sens = 627
    DevNet_VSD = 632
    Bus_FC_SA = 307
    FAC_JTrendLog = 155
    FAC_JCalendar = 161
    FAC_JEventLog = 218
    FAC_JSchedule = 263
    FAC_JNotification = 313
    Control_Sequence = 575
    ControlActivity = 536
    State_Selection_Primitive = 540
    Control_Point_Primitive = 555
    Sensor_Primitive = 556
    HWObject_AI = 240
    HWObject_AO = 241
    HWObject_BI = 242
    HWObject_BO = 239
    HWObject_CI = 243
    HWObject_PAO = 251
    Input_Float_Block = 526
    Output_Float_Block = 527
    Input_Enumeration_Block = 528
    Output_Enumeration_Block = 529
    Input_Boolean_Block = 530
    Output_Boolean_Block = 531
    HWObject_RomutecAI = 671
    HWObject_RomutecAO = 672
    HWObject_RomutecBI = 673
    HWObject_RomutecBO = 674
    HWObject_Net_Sensor_AI = 628
    HWObject_Net_Sensor_JMV = 141
    HWObject_Net_Sensor_JAV = 165
    HWObject_Net_Sensor_JBV = 168
    StandardsTableObject = 585
    Event_Log = 25
    Notification = 15
    Access_Door = 30
    Access_Credential = 32
    Access_Point = 33
    Access_Rights = 34
    Access_User = 35
    Access_Zone = 36
    Averaging = 18
    Bitstring_Value = 39
    Calendar = 6
    Characterstring_Value = 40
    Command = 7
    Credential_Data_Input = 37
    Date_Pattern_Value = 41
    Date_Value = 42
    Datetime_Pattern_Value = 43
    Datetime_Value = 44
    Event_Enrollment = 9
    File = 10
    Global_Group = 26
    Group = 11
    Integer_Value = 45
    Large_Analog_Value = 46
    Life_Safety_Point = 21
    Life_Safety_Zone = 22
    Load_Control = 28
    [Loop] = 12
    MI = 13
    MO = 14
    N2_Slave = 246
    Network_Security = 38
    Octetstring_Value = 47
    Peer_to_Peer_Disabled = 127
    Positive_Integer_Value = 48
    Program = 16
    Pulse_Converter = 24
    Schedule = 17
    Structured_View = 29
    Time_Pattern_Value = 49
    Time_Value = 50
    Trend_Log = 20
    Trend_Log_Multiple_27 = 27 '2022-11-28
    ' Names the CAF loading uses for the device and bus classes above
    STE_NIO_I_NET_200_Device_Board_Model_S_NAE35_DIO_NIO_SSDIO_SAFU_SAOU_ = Dev_JCIIOModulesOnSABus
    NIM_Device = Dev_RomutecIOModulesOnSABus
    SA_Bus = Bus_FC_SA
    RCM_Classic_Device = DevNet_RCM
    Smart_Sensor = DevNet_Sens
    Field_Application_Module = DevNet_VSD
  End Enum

  ''' <summary>
  ''' Numeric property IDs. PutProperty orders property elements by these numbers, so only the
  ''' values matter, not the order in which the members are listed here.
  ''' </summary>
  Public Enum CAFObj_PropertyIDs
    Unknown = -1

    AckRequired = 1
    ActiveText = 4
    ApplSWVersion = 12
    COVIncrement = 22
    Description = 28
    DeviceType = 31
    InactiveText = 46
    MaxValue = 65
    MinValue = 69
    ModelName = 70
    NumberOfStates = 74
    ObjectIdentifier = 75
    Polarity = 84
    PresentValue = 85
    Priority = 86
    PriorityForWriting = 88
    RecipientList = 102
    RelinquishDefault = 104
    StateText = 110
    Units = 117
    UpdateInterval = 118
    StartTime = 142
    StopTime = 143
    Setup = 518
    Slot = 519
    DisplayPrecision = 661
    MinOutValue = 652
    MaxOutValue = 653
    RestoreCommandPriority = 721
    AntiSpike = 722
    SpikeFraction = 725
    PeerReference = 748
    CarbonDioxide = 795
    NetworkAddress = 875
    StatesText = 931
    ZoneTemperature = 941
    Offset = 956
    Slot_A = 990
    Slot_B = 991
    InputList = 1062
    SNMPRequestPort = 1180
    InputRangeLow = 1293
    InputRangeHigh = 1294
    OutputRangeLow = 1295
    OutputRangeHigh = 1296
    ControllerType = 1357
    CommunicationOption = 2159
    FieldUnits = 2180
    Deadband = 2205
    ApplicationType = 2330
    MappingInfo = 2331
    Name = 2390
    Failsoft = 2567
    MACAddress = 2858
    BaudRateSelection = 2860
    DefaultValue = 3113
    SeqOrder = 3117
    ConnectionList = 3118
    MapTableAttribute = 3138
    TimeConstant = 3164
    ExposedPortsList = 3184
    AttributeID = 3365
    UserModified = 3373
    BlockList = 3375
    BlockPositionList = 3383
    ContinuationList = 3384
    MinChangeToSend = 3398
    SourceReferences = 3399
    FilterSetup = 3407
    ProcessID = 3422
    EffectiveStrokeTime = 3478
    UnitSet = 3503
    LowpassFilterEnable = 3542
    Minus20dBFrequency = 3543
    PID_And_PMAC_Data = 3546
    SourceMaxValues = 3579
    Revision = 3632
    DefaultElement = 3634
    StandardName = 3670
    StandardVersion = 3671
    DestinationReferences = 3672
    RequestedVendorID = 3675
    RequestedModelName = 3676
    BACnetExposed = 3807
    SelectionItemIncludeAndSetId = 3894
    SystemConfiguration = 3899
    SystemType = 3900
    ApplicationMapped = 3912
    LibraryPartId = 3925
    SelectionDescriptorToItemId = 3926
    SelectionModuleId = 3927
    UseCOVMinSendTime = 3930
    SignalType = 4126
    MonitorOnly = 4127
    ApplicationClassSetVersion = 4128
    DeviceModelClassSetVersion = 4129
    MAXRomutecBI_Points = 4261
    MAXRomutecBO_Points = 4262
    MAXRomutecAI_Points = 4263
    MAXRomutecAO_Points = 4264
    SelectionNodeNumber = 6001 '2022-08-11 
    I1 = 7000
    O1 = 8000

    ''' <summary>
    ''' PutProperty treats this property specially: it is inserted before the first child and
    ''' skipped when the position of other properties is worked out.
    ''' </summary>
    ItemReference = 32527

    BACnetEncodingType = 32578 '2023-03-13
    Language = 63262 '2024-09-06
  End Enum

#End Region

#Region " XML Helpers "

  ''' <summary>
  ''' Overload for callers holding an XmlNode. The cast runs outside any Try, so a node that is not
  ''' an XmlElement raises InvalidCastException to the caller rather than showing a message box.
  ''' </summary>
  Friend Function PutProperty(ByRef ParentNd As XmlNode, ByRef ChildEle As XmlElement) As XmlElement
    Return PutProperty(CType(ParentNd, XmlElement), ChildEle)
  End Function

  ''' <summary>
  ''' Inserts PropertyEle under ObjectEle and returns the inserted element, or Nothing after a
  ''' caught error. Both elements must belong to the same XmlDocument, and every existing child must
  ''' be an element with a numeric id attribute; otherwise the cast, CInt or the DOM call throws and
  ''' the error is only shown through ErrHnd.
  ''' </summary>
  Friend Function PutProperty(ByRef ObjectEle As XmlElement, ByRef PropertyEle As XmlElement) As XmlElement
    Dim ReturnVal As XmlElement = Nothing

    Try
      If ObjectEle.Name <> XML_NodeName_Object Then _
        ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, _
                 "The object element has a wrong name '" & ObjectEle.Name & "'")

      If PropertyEle.Name <> XML_NodeName_Property Then _
        ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, _
                 "The property element has a wrong name '" & PropertyEle.Name & "'")

      'append, if no property exists
      If ObjectEle.ChildNodes.Count = 0 Then
        ReturnVal = CType(ObjectEle.AppendChild(PropertyEle), XmlElement)
        Return ReturnVal
      End If

      ' A missing or non-numeric id attribute makes CInt throw here, so nothing is inserted.
      Dim PropId As Integer = CInt(PropertyEle.GetAttribute(XML_AttrName_PropID))

      'prepend, if property to be inserted is the item reference
      If PropId = CAFObj_PropertyIDs.ItemReference Then
        ReturnVal = CType(ObjectEle.InsertBefore(PropertyEle, ObjectEle.FirstChild), XmlElement)
        Return ReturnVal
      End If

      ' The value stays -1 when no child has a larger id, and that case appends at the end.
      Dim InsertPos As Integer = -1
      Dim ChildPropId As Integer
      Dim ChildEle As XmlElement
      For Idx = 0 To ObjectEle.ChildNodes.Count - 1
        ChildEle = CType(ObjectEle.ChildNodes(Idx), XmlElement)
        ChildPropId = CInt(ChildEle.GetAttribute(XML_AttrName_PropID))
        ' Skipping the item-reference child keeps it at the front. Its large id would otherwise be
        ' the first one greater than most new ids, and the new property would be placed before it.
        If ChildPropId = CAFObj_PropertyIDs.ItemReference Then Continue For '442 
        ' The strict comparison puts a new property after any existing ones with the same id.
        ' Example: children 32527, 28, 85, 117 and new id 75. 32527 is skipped, 28 is not larger,
        ' 85 is, so InsertPos = 2 and the order becomes 32527, 28, 75, 85, 117.
        If ChildPropId > PropId Then
          InsertPos = Idx
          Exit For
        End If
      Next

      If InsertPos = -1 Then
        ReturnVal = CType(ObjectEle.AppendChild(PropertyEle), XmlElement)
      Else
        ReturnVal = CType(ObjectEle.InsertBefore(PropertyEle, ObjectEle.ChildNodes(InsertPos)), XmlElement)
      End If

    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
    End Try

    Return ReturnVal
  End Function

  ''' <summary>
  ''' Reports whether ParentNd has a direct property child whose id equals PropertyId. XmlNameMgr
  ''' must map the caf prefix used in the XPath. A null argument or an unmapped prefix raises an
  ''' exception, which is caught and shown through ErrHnd, and the result is False.
  ''' </summary>
  Friend Function HasProperty(ByRef ParentNd As XmlNode, ByRef XmlNameMgr As XmlNamespaceManager, ByVal PropertyId As Integer) As Boolean
    Dim ReturnVal As Boolean = False

    Try
      If ParentNd Is Nothing Then Throw New ArgumentException("Parameter must not be nothing", "ParentNd")
      If XmlNameMgr Is Nothing Then Throw New ArgumentException("Parameter must not be nothing", "XmlNameMgr")

      ' Format "0" writes the integer as plain digits, so PropertyId 85 gives the predicate
      ' [@id=85], which XPath compares as a number.
      Dim XmlNd As XmlNode = ParentNd.SelectSingleNode("./caf:property[@id=" & PropertyId.ToString("0") & "]", XmlNameMgr)

      If XmlNd IsNot Nothing Then ReturnVal = True
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
    End Try

    Return ReturnVal
  End Function

#End Region

#Region " Error Handling "
  ''' <summary>
  ''' Shows the error text with the reporting type and method names in a modal message box. It does
  ''' not rethrow, so each caller carries on with its default return value.
  ''' </summary>
  Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
  End Sub
#End Region

End Module
